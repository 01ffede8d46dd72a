/*
 * Models one game release as a data record and wraps it with per-game info. GameDataType holds the
 * type, key, name, release dates, a RegisteryQuerier, and lists of core packages and product
 * codes. Each constructor first calls Initialize to give every field a default, then overwrites
 * what it was given. Constructors that take a name also build a RegisteryQuerier from the type and
 * name, and adopt its product code list when that list is non-empty. GameDataEncapsulated pairs a
 * GameDataType with a GameDataInfoType, and GameDataType instances sort by North American release
 * date.
 */
using System;
using System.Collections.Generic;
using S3PIWrapper.SimsGameData;
using KeyHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;
using ReleaseDateHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;
using RegisteryQuerierHelper = S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper;

namespace S3PIWrapper.SimsGameData.DataTypes
{
    public class GameDataType : IGameDataType, IComparable
    {
        private GameType m_GameType;
        private KeyHelper.KeyType m_Key;
        private string m_Name;
        private ReleaseDateHelper.ExpansionReleaseDate m_ReleaseDate;
        private RegisteryQuerierHelper.RegisteryQuerier m_GameMetrics;
        private List<CorePackageType> m_CorePackages;
        private List<ProductGuidType> m_ProductCodes;

        #region IComparable Members
        /// <summary>
        /// Orders by North American release only; a record without that date reports the default
        /// DateTime (year 1), so it sorts before every dated record.
        /// </summary>
        public int CompareTo(object obj)
        {
            return ReleaseDate.NorthAmericanRelease.CompareTo((obj as GameDataType).ReleaseDate.NorthAmericanRelease);
        }
        #endregion

        public GameDataType()
        {
            Initialize();
        }
        public GameDataType(GameType gametype, KeyHelper.KeyType key)
        {
            Initialize();
            TypeOfGame = gametype;
            m_Key = key;
        }
        public GameDataType(GameType gametype, KeyHelper.KeyType key, string name)
        {
            Initialize();
            TypeOfGame = gametype;
            m_Key = key;
            Name = name;
            // Passes the still-empty list from Initialize; if the querier reports any product
            // codes the record switches to the querier's list, otherwise it keeps its own empty
            // one.
            GameMetrics = new RegisteryQuerierHelper.RegisteryQuerier(TypeOfGame, Name, ProductCodes);
            if (GameMetrics.ProductCodes.Count > 0) { ProductCodes = GameMetrics.ProductCodes; }
        }
        public GameDataType(GameType gametype, KeyHelper.KeyType key, string name, ReleaseDateHelper.ExpansionReleaseDate releaseDate)
        {
            Initialize();
            TypeOfGame = gametype;
            m_Key = key;
            Name = name;
            ReleaseDate = releaseDate;
            // This overload builds the querier from type and name only, without a product code
            // list.
            GameMetrics = new RegisteryQuerierHelper.RegisteryQuerier(TypeOfGame, Name);
            if (GameMetrics.ProductCodes.Count > 0) { ProductCodes = GameMetrics.ProductCodes; }
        }
        public GameDataType(GameType gametype, KeyHelper.KeyType key, string name, ReleaseDateHelper.ExpansionReleaseDate releaseDate, List<ProductGuidType> ProductCodes)
        {
            Initialize();
            TypeOfGame = gametype;
            m_Key = key;
            Name = name;
            ReleaseDate = releaseDate;
            // Stores the caller's list reference itself, so later changes to that list show here;
            // the parameter shadows the property, hence this.ProductCodes below.
            m_ProductCodes = ProductCodes;
            GameMetrics = new RegisteryQuerierHelper.RegisteryQuerier(TypeOfGame, Name, this.ProductCodes);
            if (GameMetrics.ProductCodes.Count > 0) { this.ProductCodes = GameMetrics.ProductCodes; }
        }
       
        /// <summary>
        /// Sets every field so no property returns null whichever constructor ran; the two-argument
        /// constructor relies on these for the name "Unspecified", an empty release date and an
        /// empty querier.
        /// </summary>
        private void Initialize()
        {
            m_Key = new KeyHelper.KeyType();
            TypeOfGame = GameType.Sims2;
            Name = "Unspecified";
            ReleaseDate = new ReleaseDateHelper.ExpansionReleaseDate();
            GameMetrics = new RegisteryQuerierHelper.RegisteryQuerier();
            m_CorePackages = new List<CorePackageType>();
            m_ProductCodes = new List<ProductGuidType>();
        }

        #region Public Interface member Methods
        public KeyHelper.KeyType EPKey { get { return m_Key; } }
        public GameType TypeOfGame { get { return m_GameType; } internal set { m_GameType = value; } }
        public string Name { get { return m_Name; } internal set { m_Name = value; } }
        public ReleaseDateHelper.ExpansionReleaseDate ReleaseDate { get { return m_ReleaseDate; } internal set { m_ReleaseDate = value; } }
        public RegisteryQuerierHelper.RegisteryQuerier GameMetrics { get { return m_GameMetrics; } internal set { m_GameMetrics = value; } }
        /// <summary>
        /// There is no setter, so callers add packages to the returned list itself.
        /// </summary>
        public List<CorePackageType> CorePackages { get { return m_CorePackages; } }
        public List<ProductGuidType> ProductCodes { get { return m_ProductCodes; } private set { m_ProductCodes = value; } }
        #endregion
    }

    public class GameDataInfoType : IGameDataInfoType
    {
        private string m_GameDocumentsPath;

        public GameDataInfoType()
        {
            Initialize();
        }

        private void Initialize()
        {
            // Holds an empty string rather than null until an internal caller assigns the
            // documents path.
            m_GameDocumentsPath = "";
        }

        #region Public Interface
        public string GameDocumentsPath { get { return m_GameDocumentsPath; } internal set { m_GameDocumentsPath = value; } }
        #endregion
    }

    public class GameDataEncapsulated : IGameDataEncapsulated
    {
        private GameDataType m_GameData;
        private GameDataInfoType m_GameInfo;

        public GameDataEncapsulated()
        {
            Initialize();
        }
        /// <summary>
        /// Creates both parts up front, so GameData and GameInfo are never null right after
        /// construction.
        /// </summary>
        private void Initialize()
        {
            m_GameData = new GameDataType();
            m_GameInfo = new GameDataInfoType();
        }
        public GameDataType GameData { get { return m_GameData; } internal set { m_GameData = value; } }
        public GameDataInfoType GameInfo { get { return m_GameInfo; } internal set { m_GameInfo = value; } }
    }
}
