using System;
using System.Collections.Generic;
using S3PIWrapper.SimsGameData.DataTypes;

namespace S3PIWrapper.SimsGameData.Local
{
    /// <summary>
    /// The Sims 3 catalogue as Sims3.GameData builds it, every entry with what the registry says
    /// of it, installed or not.
    /// </summary>
    public class StaticGameData
    {
        private Sims3.GameData m_Sims3GameData;

        public StaticGameData()
        {
            m_Sims3GameData = new Sims3.GameData();
        }

        public GameDataInfoType GameInfo { get { return m_Sims3GameData.GameInfo; } }

        public List<GameDataType> GameData { get { return m_Sims3GameData.GameListData; } }
    }
}
