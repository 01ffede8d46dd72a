using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    /// <summary>
    /// Interface that should be implemented by all DataTypes to allow easy access to the DataType
    /// </summary>
    public interface IKeyType
    {
        /// <summary>
        /// Property retrieving the associated KeyData Instance
        /// </summary>
        KeyData Key { get; }
        /// <summary>
        /// String representation of the DataType
        /// </summary>
        /// <returns>Name of the DataType</returns>
        string ToString();
    }
}
