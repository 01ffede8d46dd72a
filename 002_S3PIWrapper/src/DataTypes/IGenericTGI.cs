namespace S3PIWrapper.DataTypes
{
    /// <summary>
    /// An interface for use in TGI designs consisting 
    /// of classes by implementing IGenericTGIValue<T,G,I>.
    /// </summary>
    /// <typeparam name="NAME">The type of the Data Type</typeparam>
    /// <typeparam name="VALUE">The type of the Data Type value</typeparam>
    public interface IGenericTGI<NAME, VALUE>
    {
        /// <summary>
        /// Every linked value carries the full type, group and instance key of its resource.
        /// </summary>
        IGenericTGI<uint, uint, ulong> TGI { get; }

        GenericLinkedType<NAME, VALUE> LinkedValue { get; }
    }
}
