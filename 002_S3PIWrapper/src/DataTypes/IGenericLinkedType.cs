namespace S3PIWrapper.DataTypes
{
    /// <summary>
    /// An interface used to link a NAME to a VALUE for exchange functions in the managed source resource
    /// </summary>
    /// <example>
    /// CompiledFiles, EmbeddedResourceKeys, LoadedAssemblies, ReferencedAssemblies, ScriptInformation
    /// are returned as a list of links to the object returned
    /// </example>
    /// <typeparam name="NAME">Name of the link</typeparam>
    /// <typeparam name="VALUE">Value of the link</typeparam>
    public interface IGenericLinkedType<NAME, VALUE>
    {
        /// <summary>
        /// Name identifies the link; Value is the object returned for it.
        /// </summary>
        NAME Name { get; }
        VALUE Value { get; }
    }
}
