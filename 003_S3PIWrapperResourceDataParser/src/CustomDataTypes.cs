/*
 * Gives the byte widths of BYTE, WORD, DWORD and QWORD as static int properties, which
 * CustomParser reads by reflection to build its labels.
 */
namespace S3PIWrapper.ResourceDataParser
{
    public static class CustomDataTypes
    {
        public static int BYTE
        {
            get { return 1; }
        }

        public static int WORD
        {
            get { return 2; }
        }

        public static int DWORD
        {
            get { return 4; }
        }

        public static int QWORD
        {
            get { return 8; }
        }
    }
}
