namespace S3PIWrapper.SimsGameData.DataTypes
{
    /// <summary>
    /// Fields: none, Sims2, Sims3, all (Sims2 and Sims3)
    /// </summary>
    public enum GameType : ushort          
    {
        /// <summary>
        /// Treated as invalid: GameData throws for it.
        /// </summary>
        none   = 0x0000,
        /// <summary>
        /// The values are distinct from ExpansionKeyType's 0x2001 to 0x2004 range.
        /// </summary>
        Sims2  = 0x1000,
        Sims3  = 0x1001,
        /// <summary>
        /// Sims2 and Sims3
        /// </summary>
        all    = 0xFFFF
    }
}
