namespace S3PIWrapper.DataTypes
{
    /// <summary>
    /// An interface for use in TGI designs 
    /// consisting of classes by implementing IGenericTGIValue<T,G,I>.
    /// </summary>
    /// <typeparam name="T">The type of the Resource type variable</typeparam>
    /// <typeparam name="G">The type of the Resource group variable</typeparam>
    /// <typeparam name="I">The type of the Resource instance variable</typeparam>
    public interface IGenericTGIValue<T, G, I>
    {
        /// <summary>
        /// Type, Group and Instance together form the key that identifies a resource in a package.
        /// </summary>
        T Type { get; }
        G Group { get; }
        I Instance { get; }
        string TypeName { get; }
        string TypeExt { get; }
    }
}
