namespace S3PIWrapper.Assemblies
{
    /// <summary>
    /// An interface for the managed source resource handler
    /// </summary>
    public interface IAssemblyData
    {
        /// <summary>
        /// Gets ScriptInfo data of an assembly resource
        /// </summary>
        /// <value>ScriptInfo</value>
        ScriptInfo ScriptInfo { get; }
    }
}
