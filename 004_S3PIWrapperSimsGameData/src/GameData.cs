using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Win32;
using DebugConsoleControl;
using S3PIWrapper.SimsGameData.DataTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;

namespace S3PIWrapper.SimsGameData
{
    /// <summary>
    /// Aggregates the Sims2 and Sims3 data for the chosen game type. A game that was not selected
    /// gives empty results through the properties.
    /// </summary>
    public class GameData : IGameData.IGenericGameData, IGameLookup
    {
        private GameType m_GameType;

        private List<GameDataType> m_ListSims2Data;
        private List<GameDataType> m_ListSims3Data;

        private Sims2.GameData m_Sims2GameData;
        private Sims3.GameData m_Sims3GameData;

        private Boolean HaveSims2Game = false;
        private Boolean HaveSims3Game = false;

        /// <summary>
        /// This class will retrieve data on ALL games that it finds. 
        /// </summary>
        public GameData() : base()
        {
            // "all" loads both games' data.
            m_GameType = GameType.all;
            Initialize();
        }

        /// <summary>
        /// This constructor takes a param of type GameType (see GameData.DataTypes.GameType enum).
        /// </summary>
        /// <param name="gametype"></param>
        public GameData(GameType gametype) : base()
        {
            // Game type "none" or any value not named in GameType makes construction throw.
            m_GameType = gametype;
            Initialize();
        }

        private void Initialize()
        {
            // These empty lists are replaced by the game's own list when that game is selected;
            // otherwise they stay empty.
            m_ListSims2Data = new List<GameDataType>();
            m_ListSims3Data = new List<GameDataType>();

            switch (m_GameType)
            {
                #region Setup For Given GameType
                case GameType.none:
                    HaveSims2Game = false;
                    HaveSims3Game = false;
                    throw new NotSupportedException("The GameType: " + m_GameType + " is unsupported.");

                case GameType.Sims2:
                    HaveSims2Game = true;
                    m_Sims2GameData = new Sims2.GameData();
                    m_ListSims2Data = m_Sims2GameData.GameListData;
                    break;

                case GameType.Sims3:
                    HaveSims3Game = true;
                    m_Sims3GameData = new Sims3.GameData();
                    m_ListSims3Data = m_Sims3GameData.GameListData;
                    break;

                case GameType.all:
                    //Change to True if there is GameData
                    HaveSims2Game = true;
                    m_Sims2GameData = new Sims2.GameData();
                    m_Sims3GameData = new Sims3.GameData();
                    HaveSims3Game = true;

                    m_ListSims2Data = m_Sims2GameData.GameListData;
                    m_ListSims3Data = m_Sims3GameData.GameListData;
                    break;

                default:
                    throw new NotImplementedException("The GameType: " + m_GameType + " has not been implemented.");
                #endregion
            }


        }

        /// <summary>
        /// Gets a list of Sims2GameData of Type GameType.GameDataType
        /// </summary>
        public List<GameDataType> Sims2GameData
        {
            get
            {
                if (!HaveSims2Game)
                {

                    // A new empty list is returned on each call, so changes to it are not kept.
                    return new List<GameDataType>();
                }

                return m_ListSims2Data;
            }
        }


        /// <summary>
        /// Gets a list of Sims3GameData of Type GameType.GameDataType
        /// </summary>
        public List<GameDataType> Sims3GameData
        {
            get
            {
                if (!HaveSims3Game)
                {
                    return new List<GameDataType>();
                }

                return m_ListSims3Data;
            }
        }


        /// <summary>
        /// Gets the Sims2 installation information.
        /// </summary>
        public GameDataInfoType Sims2GameInfo
        {
            get
            {
                if (!HaveSims2Game)
                {
                    // Returns a default GameDataInfoType rather than null when Sims2 was not
                    // selected.
                    return new GameDataInfoType();
                }

                return m_Sims2GameData.GameInfo;
            }
        }


        /// <summary>
        /// Gets the Sims3 instllation information.
        /// </summary>
        public GameDataInfoType Sims3GameInfo
        {
            get
            {
                if (!HaveSims3Game)
                {
                    return new GameDataInfoType();
                }

                return m_Sims3GameData.GameInfo;
            }
        }


        #region IGameLookup Members

        /// <summary>
        /// Lookup the data for the Installed Sims or Sims2U by the appropriate Sims of E/P key value.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        public GameDataEncapsulated Lookup(
            GameType type, KeyType key)
        {
           
            // Lookup does not check the Have flags. A game that was not loaded has null game data
            // here, and the call throws NullReferenceException.
            switch (type)
            {
                case GameType.Sims2:
                    return m_Sims2GameData.Lookup(type, key);
                case GameType.Sims3:
                    return m_Sims3GameData.Lookup(type, key);
                default:
                    throw new NotSupportedException("GameType: " + type + " is not supported for lookup.");
            }
        }

        /// <summary>
        /// Lookup the data for the Installed Sims or Sims2U by the appropriate Game of E/P name value.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        public GameDataEncapsulated Lookup(
            GameType type, String name)
        {
            // The name is passed through unchanged; how it is matched is up to the per-game
            // Lookup.
            switch (type)
            {
                case GameType.Sims2:
                    return m_Sims2GameData.Lookup(type, name);
                case GameType.Sims3:
                    return m_Sims3GameData.Lookup(type, name);
                default:
                    throw new NotSupportedException("GameType: " + type + " is not supported for lookup.");
            }
        }

        #endregion

    }
}
