using System;
using System.Linq;

using S3PIWrapper.SimsGameData.DataTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;

namespace S3PIWrapper.SimsGameData
{
    /// <summary>
    /// Finds pack data by key or by name for a single game type.
    /// </summary>
    public interface IGameLookup
    {
        /// <summary>
        /// Lookup the data for the Installed Sims or Sims2U by the appropriate Sims of E/P key value.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="key"></param>
        /// <returns></returns>
        GameDataEncapsulated Lookup(GameType type, KeyType key);

        /// <summary>
        /// Lookup the data for the Installed Sims or Sims2U by the appropriate Game of E/P name value.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        GameDataEncapsulated Lookup(GameType type, String name);


    }
}
