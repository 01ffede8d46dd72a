namespace S3PIWrapper.Assemblies
{
    /// <summary>
    /// An interface for handlers of assemblies and scripts to be imported
    /// </summary>
    /// <typeparam name="T">The type of the assembly data</typeparam>
    public interface IAssemblyManager<T>
    {
        /// <summary>
        /// Gets the data of the handled assembly
        /// </summary>
        T AssemblyData { get; }
    }
}
