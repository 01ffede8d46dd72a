using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    /// <summary>
    /// Parts of a pack key. Example: UniqueKey "EP6_A4" splits into TypeCode "EP", ReleaseNumber 6
    /// and UniqueIdentifier/LookupCode "A4".
    /// </summary>
    public interface IKeyData
    {
        /// <summary>
        /// Returns the unique key value. Useful for table lookups. Ex: EP6_A4
        /// </summary>
        String UniqueKey { get; }

        /// <summary>
        /// The value TABLE_NAME used elsewhere for short look-ups. Ex: A4
        /// </summary>
        String LookupCode { get; }

        /// <summary>
        /// The Type of Key as Named Ex: KeyTypes.ExpansionPackType (ushort: hex 2001)
        /// </summary>
        ExpansionKeyType TypeValue { get; }

        /// <summary>
        /// The Type of Key abbreviated, Ex. EP
        /// </summary>
        String TypeCode { get; }

        /// <summary>
        /// The Release Number of the Key, Ex. 6
        /// </summary>
        int ReleaseNumber { get; }

        /// <summary>
        /// The unique identifier. Ex: A4
        /// </summary>
        String UniqueIdentifier { get;  }

        /// <summary>
        /// Returns the value of the UniqueKey property: Uses Whitespace...Ex: EP6 A2
        /// </summary>
        /// <returns></returns>
        String ToString();
    }
}
