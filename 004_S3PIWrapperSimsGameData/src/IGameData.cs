/*
 * Declares two nested contracts for game data, both also inheriting IGameLookup. One exposes Sims
 * 2 and Sims 3 lists and info side by side; the other exposes a single game's list and info.
 */
using System.Collections.Generic;

namespace S3PIWrapper.SimsGameData
{
    public abstract class IGameData
    {

        public interface IGenericGameData : IGameLookup
        {

            List<DataTypes.GameDataType> Sims2GameData
            {
                get;
            }


            List<DataTypes.GameDataType> Sims3GameData
            {
                get;
            }


            DataTypes.GameDataInfoType Sims2GameInfo
            {
                get;
            }


            DataTypes.GameDataInfoType Sims3GameInfo
            {
                get;
            }
        }


        /// <summary>
        /// The Sims 2 and Sims 3 GameData classes implement this, each filling its list once at
        /// construction.
        /// </summary>
        public interface ISimsGameData : IGameLookup
        {

            List<DataTypes.GameDataType> GameListData
            {
                get;
            }


            DataTypes.GameDataInfoType GameInfo
            {
                get;
            }
        }

    }
}
