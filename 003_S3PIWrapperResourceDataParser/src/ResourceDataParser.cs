/*
 * Base class for resource parsers, holding the resource's MemoryStream and a current position.
 * ReadByte and WriteByte seek to the given offset on every call and then set StreamPosition just
 * past the bytes they touched. Subclasses chain reads by passing StreamPosition back in. Values
 * pass through hex text: ReadByte turns the bytes into a number, formats it as hex and converts it
 * back to bytes with HexEncoding, and the CONVERT_ helpers parse HexEncoding's text as base 16.
 * Failures are logged to the console and answered with placeholder values instead of exceptions.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.IO;

namespace S3PIWrapper.ResourceDataParser
{
    public class ResourceDataParser : TGIBlocklistClass
    {
        /// <summary>
        /// Subclasses use this field both directly and through __DataStream, and both refer to the
        /// same stream.
        /// </summary>
        protected MemoryStream _DataStream;
        /// <summary>
        /// Starts at 0 for each new parser and is moved by ReadByte, WriteByte and subclasses.
        /// </summary>
        private int _StreamPosition;

        public ResourceDataParser()
        {
        }


        /// <summary>
        /// Reads a 32-bit count at StreamPosition, then that many 16-byte entries, each tagged with
        /// its start offset. A count of 2 at offset 0 gives entries at 4 and 20 and leaves
        /// StreamPosition at 36. The old list is replaced first, so a failure midway leaves only
        /// the entries read in this call.
        /// </summary>
        protected void ReadTGIBlockList()
        {
            try
            {
                //Clear any previous stored tgi data
                __CreateNewTGIBlockList();

                int TGIB_COUNT = 0;
                uint TGIBLOCKS = 0;

                byte[] Data; //Just a placeholder for data being extracted

                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                TGIBLOCKS = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                TGIBlockListType _TGIBlockList = new TGIBlockListType();

                TGIB_COUNT = 0;
                while (TGIB_COUNT < (int)TGIBLOCKS)
                {
                    _TGIBlockList = new TGIBlockListType();

                    _TGIBlockList.TGIIndex = StreamPosition;

                    // Type and group come before the instance here, unlike the instance-first
                    // records in SceneGraphData.
                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _TGIBlockList.TID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _TGIBlockList.GID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.QWORD, __DataStream);
                    _TGIBlockList.I64 = CONVERT_QWORD_BYTEARRAY_TO_QWORD(Data);

                    __TGIBlockList.Add(_TGIBlockList);
                    TGIB_COUNT++;
                }

            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
            }
        }

        protected List<TGIBlockListType> _TGIBlockList
        {
            get
            {
                return __TGIBlockList;
            }
        }

        protected int _TGIBlockCount()
        {
            return __TGIBlockCount();
        }

        /// <summary>
        /// Subclass constructors attach their stream to _DataStream through this property.
        /// </summary>
        internal MemoryStream __DataStream
        {
            get
            {
                return _DataStream;
            }
            set
            {
                _DataStream = value;
            }
        }

        protected int StreamPosition
        {
            get
            {
                return _StreamPosition;
            }
            set
            {
                _StreamPosition = value;
            }
        }

        /// <summary>
        /// Reads length bytes at offset and returns them re-encoded through hex text, handling only
        /// lengths 1, 2, 4 and 8. On null arguments, an unhandled length or any other failure, it
        /// logs the error and returns the one-byte array {0}. The CONVERT_ helpers reject that
        /// array by length whenever they expect more than one byte, which gives 0.
        /// </summary>
        protected byte[] ReadByte(int? offset, int? length, MemoryStream Data)
        {

            byte[] nullreturn = new byte[1];
            nullreturn[0] = 0;

            try
            {
                if (length == null && offset == null)
                {
                    throw new ArgumentNullException("Offset must refer to a position within the stream and the Length must be a positive value.");
                }

                if (length == null)
                {
                    throw new ArgumentNullException("Length must be a positive value.");
                }

                if (offset == null)
                {
                    throw new ArgumentNullException("Offset must refer to a position within the stream.");
                }


                BinaryReader reader = new BinaryReader(Data);

                byte[] _Data = new byte[Convert.ToInt32(length)]; //put an attempt to dig the data out of the stream position requested
                reader.BaseStream.Seek((long)offset, SeekOrigin.Begin);
                // Near the end of the stream, Read may return fewer bytes and the rest stay zero.
                // Reading past the end therefore yields zeros rather than an error.
                reader.Read(_Data, 0, Convert.ToInt32(length));

                // Set before the length switch, so an unhandled length still advances the
                // position.
                StreamPosition = (int)reader.BaseStream.Position;

                int len;
                switch (Convert.ToInt32(length))
                {
                    case 1:
                        byte[] HexString = _Data;
                        string StringVersion = Utility.HexEncoding.ToString(HexString);
                        byte[] OUT = Utility.HexEncoding.GetBytes(StringVersion, out len);
                        return OUT;
                    case 2:
                        ushort WORD = BitConverter.ToUInt16(_Data, 0);
                        string WORDVersion = WORD.ToString("X4");
                        byte[] WORDBYTEARRAY = Utility.HexEncoding.GetBytes(WORDVersion, out len);
                        return WORDBYTEARRAY;
                    // On a little-endian machine, stored bytes 01 00 00 00 give 1, which is
                    // formatted as "00000001" before HexEncoding.GetBytes turns the text back into
                    // bytes.
                    case 4:
                        uint DWORD = BitConverter.ToUInt32(_Data, 0);
                        string DWORDVersion = DWORD.ToString("X8");

                        byte[] DWORDBYTEARRAY = Utility.HexEncoding.GetBytes(DWORDVersion, out len);
                        return DWORDBYTEARRAY;
                    case 8:
                        ulong QWORD = BitConverter.ToUInt64(_Data, 0);
                        string QWORDVersion = QWORD.ToString("X16");
                        byte[] QWORDBYTEARRAY = Utility.HexEncoding.GetBytes(QWORDVersion, out len);
                        return QWORDBYTEARRAY;
                    default:
                        throw new ArgumentOutOfRangeException("An unknown length type was encountered, if you need a custom type - you try entending the class: ResourceDataParser.CustomDataTypes and add your datatype in the format present in the class.");
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);

                return nullreturn;
            }
        }

        /// <summary>
        /// Writes all of data at offset and leaves StreamPosition just past it, so 4 bytes at 8
        /// gives 12. On null arguments or any write failure it logs the error and returns false.
        /// </summary>
        protected bool WriteByte(byte[] data, uint? offset, MemoryStream Data)
        {
            try
            {
                if (data == null && offset == null)
                {
                    throw new ArgumentNullException("Data must contain the bytes to write to the stream (it cannot be null) and the Offset must refer to a position within the stream.");

                }

                if (data == null)
                {
                    throw new ArgumentNullException("Length must be a positive value.");
                }

                if (offset == null)
                {
                    throw new ArgumentNullException("Offset must refer to a position within the stream.");
                }

                BinaryWriter writer = new BinaryWriter(Data);
                writer.BaseStream.Seek((long)offset, SeekOrigin.Begin);
                writer.Write(data, 0, data.Length);

                StreamPosition = (int)writer.BaseStream.Position;

                return true;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// The array must be exactly CustomDataTypes.WORD long. Its HexEncoding text gets a 0x
        /// prefix, which Convert accepts in base 16, and is then parsed. A rejection or parse error
        /// is logged and returns 0, so a genuine 0 and a failure look the same.
        /// </summary>
        protected ushort CONVERT_WORD_BYTEARRAY_TO_WORD(byte[] WORD_ARRAY)
        {
            try
            {
                if (WORD_ARRAY == null)
                {
                    throw new ArgumentNullException("WORD_ARRAY cannot be null.");
                }

                if (WORD_ARRAY.Length < CustomDataTypes.WORD)
                {
                    throw new ArgumentLengthException("Length of WORD_ARRAY cannot be less than the size of a WORD.");
                }

                if (WORD_ARRAY.Length > CustomDataTypes.WORD)
                {
                    throw new ArgumentLengthException("Length of WORD_ARRAY cannot exceed the size of a WORD.");
                }

                string Mid;
                Mid = "0x" + Utility.HexEncoding.ToString(WORD_ARRAY);
                return Convert.ToUInt16(Mid, 16);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return 0;
            }
        }

        /// <summary>
        /// Applies the same checks and parsing as the WORD version to a
        /// CustomDataTypes.DWORD-length array. A failed ReadByte's one-byte array ends here as 0.
        /// </summary>
        protected uint CONVERT_DWORD_BYTEARRAY_TO_DWORD(byte[] DWORD_ARRAY)
        {
            try
            {
                if (DWORD_ARRAY == null)
                {
                    throw new ArgumentNullException("DWORD_ARRAY cannot be null.");
                }

                if (DWORD_ARRAY.Length < CustomDataTypes.DWORD)
                {
                    throw new ArgumentLengthException("Length of DWORD_ARRAY cannot be less than the size of a DWORD.");
                }

                if (DWORD_ARRAY.Length > CustomDataTypes.DWORD)
                {
                    throw new ArgumentLengthException("Length of DWORD_ARRAY cannot exceed the size of a DWORD.");
                }

                string Mid;
                Mid = "0x" + Utility.HexEncoding.ToString(DWORD_ARRAY);
                return Convert.ToUInt32(Mid, 16);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return 0;
            }
        }

        /// <summary>
        /// The QWORD version of the same conversion, using CustomDataTypes.QWORD as the length and
        /// parsing with Convert.ToUInt64.
        /// </summary>
        protected ulong CONVERT_QWORD_BYTEARRAY_TO_QWORD(byte[] QWORD_ARRAY)
        {
            try
            {
                if (QWORD_ARRAY == null)
                {
                    throw new ArgumentNullException("DWORD_ARRAY cannot be null.");
                }

                if (QWORD_ARRAY.Length < CustomDataTypes.QWORD)
                {
                    throw new ArgumentLengthException("Length of QWORD_ARRAY cannot be less than the size of a QWORD.");
                }

                if (QWORD_ARRAY.Length > CustomDataTypes.QWORD)
                {
                    throw new ArgumentLengthException("Length of QWORD_ARRAY cannot exceed the size of a QWORD.");
                }

                string Mid;
                Mid = "0x" + Utility.HexEncoding.ToString(QWORD_ARRAY);
                return Convert.ToUInt64(Mid, 16);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return 0;
            }
        }

        /// <summary>
        /// Maps each byte to the char with the same code, so 0x48 0x69 becomes "Hi" and bytes above
        /// 0x7F become Latin-1 characters. Null input is logged and returns an empty string.
        /// </summary>
        protected string CONVERT_HEXSTRING_TO_ASCII(byte[] HexString)
        {
            try
            {
                int NUM_CHARS = HexString.Length;
                char[] CHARS = new char[NUM_CHARS];

                string Mid = "";
                int index = 0;
                for (index = 0; index < NUM_CHARS; index++)
                {
                    CHARS[index] = (char)HexString[index];
                }

                Mid = new string(CHARS);
                return Mid;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return "";
            }
        }
    }
}
