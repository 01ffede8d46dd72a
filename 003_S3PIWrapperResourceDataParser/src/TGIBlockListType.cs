/*
 * One TGI entry: type, group and 64-bit instance, plus TGIIndex, the stream offset where the entry
 * starts.
 */
namespace S3PIWrapper.ResourceDataParser
{
    public class TGIBlockListType
    {
        public int TGIIndex;
        public ulong I64;
        public uint TID;
        public uint GID;

        public TGIBlockListType()
        {
            TGIIndex = 0;
            I64 = 0;
            TID = 0;
            GID = 0;
        }
    }
}
