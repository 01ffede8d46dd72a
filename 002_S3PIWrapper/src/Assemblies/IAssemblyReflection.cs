namespace S3PIWrapper.Assemblies
{
    /// <summary>
    /// An interface to reflect a managed, .NET assembly
    /// </summary>
    public interface IAssemblyReflection
    {
        /// <summary>
        /// Get the name of the managed assembly
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Get the file name of the managed assembly
        /// </summary>
        string FileName { get; }
        /// <summary>
        /// Get the version number of the managed assembly
        /// </summary>
        string Version { get; }
        /// <summary>
        /// Get culture information of the managed assembly
        /// </summary>
        string Culture { get; }
        /// <summary>
        /// Get the public key token of the managed assembly
        /// </summary>
        string PublicKeyToken { get; }
        /// <summary>
        /// Get the file size of the managed assembly
        /// </summary>
        double Size { get; }
        /// <summary>
        /// Get the assembly in .NET Framework format
        /// </summary>
        System.Reflection.Assembly Assembly { get; }
        /// <summary>
        /// Get the assembly format as a formatted string
        /// </summary>
        string AssemblyFormat { get; }
    }
}
