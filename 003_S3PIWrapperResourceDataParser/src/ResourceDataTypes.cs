/*
 * Declares three property-bag classes: per-language string-table text with its IDs and stream, a
 * named byte span, and a named color value. Every property reads or writes its backing field
 * directly, with no checks.
 */
using System;

namespace S3PIWrapper.ResourceDataParser
{
    /// <summary>
    /// CatalogParser keeps one instance per STBL_LANG_ID member and writes the same name,
    /// description and IDs into each one.
    /// </summary>
    public class _LANG_ID_TYPE
    {
        private string _name;

        private string _desc;

        private ulong _guid_name;

        private ulong _guid_desc;

        private STBL_LANG_ID _lang_id;

        /// <summary>
        /// Starts as null. CatalogParser's constructor sets it to either a new stream or the
        /// caller's shared stream, and CreateSTBLResource replaces it with a new one.
        /// </summary>
        private System.IO.MemoryStream _data_stream = null;

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        public string Description
        {
            get
            {
                return _desc;
            }
            set
            {
                _desc = value;
            }
        }

        /// <summary>
        /// A plain ulong, so it is 0 until set; WriteEntry throws on a zero ID.
        /// </summary>
        public ulong NameGUID
        {
            get
            {
                return _guid_name;
            }
            set
            {
                _guid_name = value;
            }
        }

        public ulong DescGUID
        {
            get
            {
                return _guid_desc;
            }
            set
            {
                _guid_desc = value;
            }
        }

        public STBL_LANG_ID LANG_ID
        {
            get
            {
                return _lang_id;
            }
            set
            {
                _lang_id = value;
            }
        }

        public System.IO.MemoryStream DataStream
        {
            get
            {
                return _data_stream;
            }
            set
            {
                _data_stream = value;
            }
        }
    }

    /// <summary>
    /// Describes a named field by its width in bytes and its offset; CustomParser's lists are typed
    /// with it.
    /// </summary>
    public class _BYTE_SIZE_TYPE
    {
        private string _data_name;

        private byte _byte_length;

        private UInt32 _data_offset;

        public string DataName
        {
            get
            {
                return _data_name;
            }
            set
            {
                _data_name = value;
            }
        }

        /// <summary>
        /// Stored as a byte, so widths range from 0 to 255.
        /// </summary>
        public byte ByteLength
        {
            get
            {
                return _byte_length;
            }
            set
            {
                _byte_length = value;
            }
        }

        public UInt32 DataOffset
        {
            get
            {
                return _data_offset;
            }
            set
            {
                _data_offset = value;
            }
        }
    }

    /// <summary>
    /// Pairs a color name with a value; both are strings, so no numeric format is enforced.
    /// </summary>
    public class _COLOR_TYPE
    {
        private string _color_name;

        private string _color_value;

        public string ColorValue
        {
            get
            {
                return _color_value;
            }
            set
            {
                _color_value = value;
            }
        }

        public string ColorName
        {
            get
            {
                return _color_name;
            }
            set
            {
                _color_name = value;
            }
        }
    }
}
