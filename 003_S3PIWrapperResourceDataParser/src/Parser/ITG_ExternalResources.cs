/*
 * Holds one external resource reference of a scenegraph resource: its instance, type, group and
 * the stream offset where its record starts.
 */
namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class ITG_ExternalResources
    {
        public uint Offset;
        public ulong I64;
        public uint TID;
        public uint GID;

        public ITG_ExternalResources()
        {
            I64 = 0;
            TID = 0;
            GID = 0;
        }
    }
}
