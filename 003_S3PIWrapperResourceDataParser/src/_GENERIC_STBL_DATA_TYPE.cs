/*
 * One string table entry: a 64-bit key and its decoded text, which is empty by default.
 */
namespace S3PIWrapper.ResourceDataParser
{
    public class _GENERIC_STBL_DATA_TYPE
    {
        public ulong GUID;
        public string TEXT;

        public _GENERIC_STBL_DATA_TYPE()
        {
            GUID = 0;
            TEXT = "";
        }
    }
}
