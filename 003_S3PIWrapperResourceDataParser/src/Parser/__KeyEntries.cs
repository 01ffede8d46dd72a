/*
 * Declares an empty public class with only a parameterless constructor.
 */
namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class __KeyEntries
    {
        public __KeyEntries() { }
    }
}
