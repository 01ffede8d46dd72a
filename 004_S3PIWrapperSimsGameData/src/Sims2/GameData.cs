/*
 * Builds the fixed catalogue of The Sims 2 base game, expansions and stuff packs once, in the
 * constructor, and answers lookups against it. Each entry pairs a game type, an expansion key (key
 * type, number and short code), a display name, release dates and a list of product codes. The
 * list is sorted once filling is done. GameInfo carries the documents folder shared by all
 * entries. Both Lookup overloads scan the sorted list and return the game info together with the
 * first entry that matches, or an empty GameDataType when none does.
 */
using System;
using System.Collections.Generic;
using S3PIWrapper.SimsGameData.DataTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;
using PathStringHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.PathStringHelper;
using ReleaseDateHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;

namespace S3PIWrapper.SimsGameData.Sims2
{
    class GameData : IGameData.ISimsGameData
    {
        /// <summary>
        /// Filled and sorted once by Initialize; no other code here changes it.
        /// </summary>
        private List<GameDataType> m_GameListData;
        private GameDataInfoType m_GameInfo;

        public GameData()
        {
            Initialize();
        }

        /// <summary>
        /// Runs from the constructor only, so every instance rebuilds its own catalogue and
        /// documents path.
        /// </summary>
        private void Initialize()
        {
            m_GameListData = new List<GameDataType>();
            m_GameInfo = new GameDataInfoType();

            List<ProductGuidType> tempProdGuid;

            // The documents path is resolved from the user's Personal folder at construction time
            // and is not refreshed afterwards.
            m_GameInfo.GameDocumentsPath = new PathStringHelper.PathHelper(Environment.SpecialFolder.Personal, "\\EA Games\\The Sims 2").Path;

            GameDataType sims2;

            // A fresh list is created before each entry, so no two entries are handed the same
            // list object.
            tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("8AB8D458-939E-403F-0097-9BA1C1F013D5"));
            // Entries given two release dates use the two-date ExpansionReleaseDate constructor,
            // and stuff packs further down pass a single date.
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 0, "BASE"), "The Sims 2", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2004, 9, 14), new DateTime(2004, 9, 16)), tempProdGuid);
            m_GameListData.Add(sims2);

            tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("8FD3F4BA-A4A6-4380-00A6-CC6853AB2DC2"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 1, "UNI"), "The Sims 2 University", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2005, 3, 1), new DateTime(2005, 3, 2)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("F7529650-B9DB-481B-0089-A2AC3C2821C1"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 2, "NTL"), "The Sims 2 Nightlife", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2005, 9, 13), new DateTime(2005, 9, 13)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("7B3577F5-1D82-4C9B-008B-69D026FD8BCA"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 3, "OFB"), "The Sims 2 Open For Business", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2006, 3, 2), new DateTime(2006, 3, 2)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("4817189D-1785-4627-A33C-39FD90919300"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 4, "PET"), "The Sims 2 Pets", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2006, 10, 17), new DateTime(2006, 10, 20)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("DFEF49D9-FC95-4301-99B9-2FB91C6ABA06"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 5, "SES"), "The Sims 2 Seasons", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2007, 3, 1), new DateTime(2007, 3, 2)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("F248ADFA-64E0-4B03-8A83-059078BED6A0"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 6, "BV"), "The Sims 2 Bon Voyage", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2007, 9, 4), new DateTime(2007, 9, 7)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("87F6C83D-F949-4D14-B5CB-DC8C75F8932D"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 7, "FT"), "The Sims 2 FreeTime", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2008, 2, 26), new DateTime(2008, 2, 22)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("B6F5B704-06D3-4687-90F3-6195304AD755"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 8, "AL"), "The Sims 2 Apartment Life", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2008, 8, 27), new DateTime(2008, 8, 29)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("1A2A15C2-6780-49C1-B296-503230E9DE00"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2, 9, "MGS"), "The Sims 2 Mansion and Garden Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2008, 11, 17)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("6BDD9CE6-D0A6-478A-BAD3-BA6945E89EB0"));
            // Stuff packs switch to the Sims2_StuffPacks key type, and their numbers restart at 1
            // instead of continuing from the expansions.
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 1, "FFF"), "The Sims 2 Family Fun Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2006, 4, 13)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            // No product code is known for this entry, so its install is found by display name.
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 2, "GLF"), "The Sims 2 Glamour Life Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2006, 8, 31)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("EAA38532-7AD0-4F78-918A-4F4F02096ECE"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 4, "CES"), "The Sims 2 Celebration! Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2007, 4, 3)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("84DDE556-43EF-43ED-B2DF-37AF9E5DDD75"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 5, "HMS"), "The Sims 2 H&M Fashion Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2007, 6, 5)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("5C648FDB-0138-4619-B66E-230EF53E8E2C"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 6, "TSS"), "The Sims 2 Teen Style Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2007, 11, 5)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("6522C636-B04C-4333-9BEB-9E0C0B6350D6"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 7, "KBS"), "The Sims 2 Kitchen & Bath Interior Design Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2008, 4, 15)), tempProdGuid);
            m_GameListData.Add(sims2); tempProdGuid = new List<ProductGuidType>();
            tempProdGuid.Add(new ProductGuidType("6E17F9751-F056-4335-B718-8AF1B1092AFB"));
            sims2 = new GameDataType(GameType.Sims2, new KeyType(ExpansionKeyType.Sims2_StuffPacks, 8, "IHS"), "The Sims 2 IKEA Home Stuff", new ReleaseDateHelper.ExpansionReleaseDate(new DateTime(2008, 6, 24)), tempProdGuid);
            m_GameListData.Add(sims2);

            // Sort uses GameDataType's default comparison, so lookups walk the list in that order
            // rather than in the order of the Add calls above.
            m_GameListData.Sort();
        }

        #region IGameData.ISimsGameData Members

        /// <summary>
        /// Returns the live list, so a caller that adds, removes or reorders entries changes what
        /// later lookups on this instance see.
        /// </summary>
        public List<GameDataType> GameListData
        {
            get { return m_GameListData; }
        }

        public GameDataInfoType GameInfo
        {
            get { return m_GameInfo; }
        }

        /// <summary>
        /// Walks the list and stops at the first entry whose UniqueKey or LookupCode equals the
        /// requested key's. Each non-matching entry resets GameData to an empty GameDataType, and a
        /// later match overwrites it. So when nothing matches, the caller gets an empty entry, not
        /// null. A null EPKey throws when its Key is read.
        /// </summary>
        public GameDataEncapsulated Lookup(GameType type, S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper.KeyType EPKey)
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
        /// Compares names case-insensitively through ToLower. The four tests run per entry, not per
        /// pass over the list. Since Contains also covers the exact, prefix and suffix cases, the
        /// result is the first entry in sorted order whose name contains the text, even if a later
        /// entry matches exactly.
        /// </summary>
        public GameDataEncapsulated Lookup(GameType type, string name)
        {
            GameDataEncapsulated g = new GameDataEncapsulated();
            g.GameInfo = GameInfo;

            foreach (GameDataType s in GameListData)
            {
                // Example: searching for "the sims 2" returns whichever Sims 2 entry sorts first.
                // An empty name is contained in every name, so it returns the first entry.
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
                // Only reached when this entry failed all four tests; a later match replaces this
                // empty placeholder.
                g.GameData = new GameDataType();
            }

            return g;
        }

        #endregion
    }
}
