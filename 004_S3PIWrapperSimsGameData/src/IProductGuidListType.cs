/*
 * Exposes a game's list of installer product codes for registry matching.
 */
using System.Collections.Generic;

namespace S3PIWrapper.SimsGameData
{
    public interface IProductGuidListType
    {
        List<S3PIWrapper.SimsGameData.DataTypes.ProductGuidType> ProductCodes { get; }
    }
}
