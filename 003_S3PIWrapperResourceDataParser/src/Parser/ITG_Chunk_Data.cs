/*
 * Holds one internal chunk of a scenegraph resource: where its 16-byte instance/type/group record
 * starts, and its chunk offset and size from a later table.
 */
namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class ITG_Chunk_Data
    {
        public uint Offset;
        public ulong I64;
        public uint TID;
        public uint GID;
        public uint ChunkSize;
        public uint ChunkOffset;

        public ITG_Chunk_Data()
        {
            I64 = 0;
            TID = 0;
            GID = 0;
            ChunkSize = 0;
            ChunkOffset = 0;
        }
    }
}
