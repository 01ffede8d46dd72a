using System;
using System.Collections.Generic;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper;
using S3PIWrapper.SimsGameData.DataTypes;

namespace S3PIWrapper.SimsGameData
{
    /// <summary>
    /// Data for one game or pack, comparable so that lists of them can be sorted.
    /// </summary>
    public interface IGameDataType : IComparable
    {
        /// <summary>
        /// Gets the EPKey (KeyType) for the Sims or Sims2U game.
        /// See DataTypes.HelperTypes.KeyHelper.KeyType
        /// </summary>
        KeyType EPKey { get; }

        /// <summary>
        /// Gets the Name (String) for the Sims or Sims2U game.
        /// </summary>
        String Name { get;  }
        
        /// <summary>
        /// Gets the ReleaseDate (ExpansionReleaseDate) for the Sims or Sims2U game.
        /// </summary>
        ExpansionReleaseDate ReleaseDate { get; }

        /// <summary>
        /// Gets the GameMetrics (RegisteryQuerier) for the Sims or Sims2U game.
        /// </summary>
        RegisteryQuerier GameMetrics { get; }

        /// <summary>
        /// Gets a List of Core Package Types, see: DataTypes.CorePackageType
        /// </summary>
        List<CorePackageType> CorePackages { get; }


        /// <summary>
        /// Gets the List of Product Codes for the Sims or Sims2U Game.
        /// </summary>
        List<S3PIWrapper.SimsGameData.DataTypes.ProductGuidType> ProductCodes { get; }

    }
}
