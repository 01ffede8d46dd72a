/*
 * Turns a KeyType's type, release number and optional identifier into string keys. CreateKey maps
 * the type to a two-letter code, stores it for TypeCode, and returns the code plus the number,
 * with "_" and the identifier appended when one is set.
 */
using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    /// <summary>
    /// Helper type to convert from the enum ExpansionKey to a string representation
    /// </summary>
    public class KeyData : IKeyData
    {
        private string m_epKey;
        private ExpansionKeyType m_epType;
        private int m_epNum;
        private string m_uid;

        public KeyData()
        {
            Initialize();
        }
        /// <summary>
        /// Copies the fields straight from KeyType, since they are internal, and reruns CreateKey
        /// so TypeCode matches the copied type.
        /// </summary>
        public KeyData(KeyType keyType)
        {
            Initialize();
            m_epType = keyType.m_epType;
            m_epNum = keyType.m_epNum;
            m_uid = keyType.m_uid;
            CreateKey();
        }

        private void Initialize()
        {
            m_epType = ExpansionKeyType.UnknownType;
            m_epNum = 0;
            m_uid = "";
            // Called here so TypeCode is already "UN" even for an object built with no key.
            CreateKey();
        }

        #region IKeyData implementation
        public string UniqueKey { get { return CreateKey(); } }
        /// <summary>
        /// Omits the identifier: type ExpansionPackType, number 3 and identifier "x" give
        /// LookupCode "EP3" but UniqueKey "EP3_x".
        /// </summary>
        public string LookupCode { get { return TypeCode + ReleaseNumber; } }
        public ExpansionKeyType TypeValue { get { return m_epType; } }
        public string TypeCode { get { return m_epKey; } }
        public int ReleaseNumber { get { return m_epNum; } }
        public string UniqueIdentifier { get { return m_uid; } }
        #endregion

        private string CreateKey()
        {
            string key = "";

            switch (m_epType)
            {
                case ExpansionKeyType.ExpansionPackType: m_epKey = ExpansionKeys.ExpansionPack; break;
                case ExpansionKeyType.StoreContentType: m_epKey = ExpansionKeys.StoreContent; break;
                case ExpansionKeyType.StuffPackType: m_epKey = ExpansionKeys.StuffPack; break;
                case ExpansionKeyType.UnknownType: m_epKey = ExpansionKeys.Unknown; break;
                // Any other enum value also falls back to the Unknown code, so "BG" is never
                // produced by this switch.
                default: m_epKey = ExpansionKeys.Unknown; break;
            }
            if (UniqueIdentifier != "")
            { key = m_epKey + m_epNum + "_" + UniqueIdentifier; }
            else
            { key = m_epKey + m_epNum; }
            return key;
        }

        /// <summary>
        /// Wrapper of UniqueKey. Returns the results of the key that the class internally generates.
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            return UniqueKey;
        }
    }
}
