/*
 * Builds the fixed catalogue of The Sims 3 entries once, in the constructor, and sorts it. Each
 * entry also records its core package files, built from the game path that entry's GameMetrics
 * reports. Lookups scan the sorted list the same way as the Sims 2 catalogue and return the shared
 * game info with the first matching entry, or an empty GameDataType.
 */
using System;
using System.Collections.Generic;
using S3PIWrapper.SimsGameData.DataTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;
using PathStringHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.PathStringHelper;
using ReleaseDateHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;

namespace S3PIWrapper.SimsGameData.Sims3
{
    class GameData : IGameData.ISimsGameData
    {
        private List<GameDataType> m_GameListData;
        private GameDataInfoType m_GameInfo;

        public GameData()
        {
            Initialize();
        }

        private void Initialize()
        {
            m_GameListData = new List<GameDataType>();
            m_GameInfo = new GameDataInfoType();

            List<ProductGuidType> tempProdGuid;

            // The documents folder is resolved once from the user's Personal folder and shared by
            // every entry through GameInfo.
            m_GameInfo.GameDocumentsPath = new PathStringHelper.PathHelper(Environment.SpecialFolder.Personal, "\\Electronic Arts\\The Sims 3").Path;

            GameDataType sims3;

            tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("C05D8CDB-417D-4335-A38C-A0659EDFD6B8"));
            sims3 = new GameDataType(GameType.Sims3, new KeyType(ExpansionKeyType.Sims2, 0, "BASE"), "The Sims 3", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2009, 6, 2)), tempProdGuid);
            // The package paths are read from GameMetrics right after the entry is built, so they
            // are fixed at construction. PackageExists then checks each file on disk whenever it
            // is read.
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\Gameplay.package"));
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\Scripts.package"));
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\simcore.package"));
            m_GameListData.Add(sims3);

            tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("BA26FFA5-6D47-47DB-BE56-34C357B5F8CC"));
            // A fresh product-code list is made for this entry, so it shares no list object with
            // the base game entry.
            sims3 = new GameDataType(GameType.Sims3, new KeyType(ExpansionKeyType.Sims2, 1, "WA"), "The Sims 3 World Adventures", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2009, 11, 17), new DateTime(2009, 11, 20)), tempProdGuid);
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\Gameplay.package"));
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\Scripts.package"));
            sims3.CorePackages.Add(new CorePackageType(sims3.GameMetrics.GamePath + "\\Game\\Bin\\simcore.package"));
            m_GameListData.Add(sims3);

            // The default GameDataType comparison decides the order that both Lookup methods walk.
            m_GameListData.Sort();
        }

        #region IGameData.ISimsGameData Members

        public List<GameDataType> GameListData
        {
            get { return m_GameListData; }
        }

        public GameDataInfoType GameInfo
        {
            get { return m_GameInfo; }
        }

        /// <summary>
        /// The first entry whose UniqueKey or LookupCode equals the requested key's wins and ends
        /// the loop. If none match, GameData is the empty GameDataType set by the last iteration.
        /// </summary>
        public GameDataEncapsulated Lookup(GameType type, KeyType EPKey)
        {
            GameDataEncapsulated g = new GameDataEncapsulated();
            g.GameInfo = GameInfo;

            foreach (GameDataType s in GameListData)
            {
                if (s.EPKey.Key.UniqueKey == EPKey.Key.UniqueKey)
                {
                    g.GameData = s; break;
                }
                if (s.EPKey.Key.LookupCode == EPKey.Key.LookupCode)
                {
                    g.GameData = s; break;
                }
                g.GameData = new GameDataType();
            }

            return g;
        }

        /// <summary>
        /// Case-insensitive match on the display name. Because Contains covers the other three
        /// tests, the first entry in sorted order whose name contains the text is returned, so
        /// "world" finds "The Sims 3 World Adventures".
        /// </summary>
        public GameDataEncapsulated Lookup(GameType type, string name)
        {
            GameDataEncapsulated g = new GameDataEncapsulated();
            g.GameInfo = GameInfo;

            foreach (GameDataType s in GameListData)
            {
                if (s.Name.ToLower() == name.ToLower())
                {
                    g.GameData = s; break;
                }
                if (s.Name.ToLower().StartsWith(name.ToLower()))
                {
                    g.GameData = s; break;
                }
                if (s.Name.ToLower().EndsWith(name.ToLower()))
                {
                    g.GameData = s; break;
                }
                if (s.Name.ToLower().Contains(name.ToLower()))
                {
                    g.GameData = s; break;
                }
                // Placeholder for an entry that failed all four tests; a match on a later entry
                // overwrites it.
                g.GameData = new GameDataType();
            }

            return g;
        }

        #endregion
    }
}
