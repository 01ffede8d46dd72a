using System;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.KeyHelper
{
    /// <summary>
    /// Kinds of add-on. The values start at 0x2001 so they do not overlap GameType's values.
    /// </summary>
    public enum ExpansionKeyType : ushort
    {
        /// <summary>
        /// Expansion Pack Key Type
        /// </summary>
        ExpansionPackType = 0x2001,

        /// <summary>
        /// Stuff Pack Key Type
        /// </summary>
        StuffPackType     = 0x2002,

        /// <summary>
        /// Store Content Type
        /// </summary>
        StoreContentType  = 0x2003,

        /// <summary>
        /// Used for keys that fit none of the other kinds.
        /// </summary>
        UnknownType       = 0x2004,

        /// <summary>
        /// The base game counts as expansion number 0, so its lookup code is "EP0".
        /// </summary>
        Base              = ExpansionPackType,

        /// <summary>
        /// The key type the game catalogues give their base games and expansion packs.
        /// </summary>
        Sims2             = ExpansionPackType,

        /// <summary>
        /// The key type the game catalogues give their stuff packs.
        /// </summary>
        Sims2_StuffPacks  = StuffPackType
    }
}
