namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    /// <summary>
    /// Helper class for value of ExpansionKeys
    /// </summary>
    public class KeyType : IKeyType
    {
        /// <summary>
        /// Internal so KeyData can copy these fields directly.
        /// </summary>
        internal ExpansionKeyType m_epType;
        internal int m_epNum;
        internal string m_uid;

        public KeyType()
        {
            Initialize();
        }
        public KeyType(ExpansionKeyType epType, int epNum)
        {
            Initialize();
            m_epType = epType;
            m_epNum = epNum;
        }
        /// <summary>
        /// A null uid is kept as given; KeyData then treats it as a set identifier and the key ends
        /// with a bare "_".
        /// </summary>
        public KeyType(ExpansionKeyType epType, int epNum, string uid)
        {
            Initialize();
            m_epType = epType;
            m_epNum = epNum;
            m_uid = uid;
        }

        private void Initialize()
        {
            m_epType = ExpansionKeyType.UnknownType;
            m_epNum = 0;
            m_uid = "";
        }

        #region IKeyType Implementation
        private string Uid { get { return m_uid; } }
        /// <summary>
        /// Builds a new KeyData on each read, so it always reflects the current fields.
        /// </summary>
        public KeyData Key { get { return new KeyData(this); } }
        #endregion

        /// <summary>
        /// Wrapper of this.Key.UniqueKey. Returns the results of the key that the class internally generates.
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            return Key.UniqueKey;
        }

    }
}
