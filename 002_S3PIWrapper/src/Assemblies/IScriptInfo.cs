using ICall.ICaller;

using S3PIWrapper.DataTypes;

namespace S3PIWrapper.Assemblies
{
    /// <summary>
    /// An interface for the script information of an assembly resource
    /// </summary>
    public interface IScriptInfo
    {
        AssemblyInfo AssemblyInfo { get; }
        AssemblyTGI TGI { get; }
        /// <summary>
        /// Exposed as read as it stands; the meaning of the field is not given here.
        /// </summary>
        byte Unknown1 { get; }
        uint Unknown2 { get; }
        void ExportAssembly(string ExportPath);
        void ImportAssembly(string AssemblyToImport, string ResourceName);
        bool IsExported { get; }
        bool IsImported { get; }
        ICallBack ImporterCallBack { get; }
    }

    /// <summary>
    /// An interface giving access to the script information
    /// </summary>
    public interface IScriptTGIInfo
    {
        /// <summary>
        /// For types that can supply script information without implementing the full IScriptInfo.
        /// </summary>
        ScriptInfo ScriptInfo { get; }
    }
}
