/*
 * Exposes a single installer product code as a string value.
 */
using System;

namespace S3PIWrapper.SimsGameData
{
    public interface IProductGuidType
    {
        /// <summary>
        /// The registry search matches this against upper-cased subkey names, so lower-case codes
        /// never match.
        /// </summary>
        String ProductCode {get;}
    }
}
