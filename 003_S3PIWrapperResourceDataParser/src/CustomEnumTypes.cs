/*
 * Declares two language enums, one keyed by installer language code and one numbering string-table
 * languages from zero; CatalogParser links the two by member name.
 */
namespace S3PIWrapper.ResourceDataParser
{
    /// <summary>
    /// Values are not contiguous. Only members whose name also appears in STBL_LANG_ID convert to a
    /// language of their own, so ENG_US and Unknown convert to 0.
    /// </summary>
    public enum INSTALLER_LANG_ID : ushort
    {
        Unknown = 0x000,
        English = 0x009,
        ENG_US = 0x409,
        Czech = 0x405,
        Danish = 0x406,
        Dutch = 0x413,
        Finnish = 0x40B,
        French = 0x40C,
        German = 0x407,
        Greek = 0x408,
        Hungarian = 0x40E,
        Italian = 0x410,
        Norwegian = 0x414,
        Polish = 0x415,
        Standard_Portuguese = 0x816,
        Brazilian_Portuguese = 0x416,
        Russian = 0x419,
        Spanish = 0x40A,
        Swedish = 0x41D
    }

    /// <summary>
    /// Members take implicit values 0 to 22 in declared order, so inserting or reordering members
    /// changes every later value.
    /// </summary>
    public enum STBL_LANG_ID : byte
    {
        English,
        Chinese,
        Taiwanese,
        Czech,
        Danish,
        Dutch,
        Finnish,
        French,
        German,
        Greek,
        Hungarian,
        Italian,
        Japanese,
        Korean,
        Norwegian,
        Polish,
        Standard_Portuguese,
        Brazilian_Portuguese,
        Russian,
        Spanish,
        Mexican,
        Swedish,
        Thai
    }
}
