/*
 * Parses a string table from a MemoryStream into a list of key/text pairs when the object is
 * constructed. Each constructor passes the stream to ReadSTBL. ReadSTBL seeks to 0 and reads a
 * 17-byte header, of which only the entry count is used. It then reads each entry's 64-bit key,
 * character count and UTF-16 text in file order. A null stream leaves the list empty, and a read
 * failure is logged to the console while the entries already read are kept.
 */
using System;
using System.Collections.Generic;

using System.IO;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class GenericSTBLReader
    {
        /// <summary>
        /// Entries are stored in file order, and duplicate keys are kept as separate items.
        /// </summary>
        List<_GENERIC_STBL_DATA_TYPE> _STBL_DATA = new List<_GENERIC_STBL_DATA_TYPE>();

        public GenericSTBLReader(MemoryStream DataStream)
        {
            if (DataStream == null)
                return;
            ReadSTBL(DataStream);
        }
        /// <summary>
        /// The language ID is accepted but not read, so this behaves like the one-argument
        /// constructor.
        /// </summary>
        public GenericSTBLReader(MemoryStream DataStream, ushort _INSTALLER_LANG_ID)
        {
            if (DataStream == null)
                return;
            ReadSTBL(DataStream);
        }

        /// <summary>
        /// Writes data at offset and returns the position just past it, so 8 bytes at offset 17
        /// returns 25. Any failure is logged and returns 0. The writer is not disposed, because
        /// disposing a BinaryWriter also closes the stream.
        /// </summary>
        private uint UpdateData(byte[] data, uint offset, MemoryStream DataStream)
        {

            try
            {

                BinaryWriter writer = new BinaryWriter(DataStream);
                writer.BaseStream.Seek(offset, SeekOrigin.Begin);
                writer.Write(data, 0, data.Length);
                return (uint)writer.BaseStream.Position;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return 0;
            }
        }

        /// <summary>
        /// Returns a buffer of the requested length even when fewer bytes remain, with the unread
        /// bytes left as zero. If allocation, seek or read fails, for example with a negative
        /// length, it logs the error and returns null.
        /// </summary>
        private byte[] ReadData(uint offset, int length, MemoryStream DataStream)
        {
            try
            {
                byte[] _Data = new byte[length]; //put an attempt to dig the data out of the offset requested
                BinaryReader reader = new BinaryReader(DataStream);
                reader.BaseStream.Seek(offset, SeekOrigin.Begin);
                reader.Read(_Data, 0, _Data.Length);

                return _Data;
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return null;
            }
        }

        private void ReadSTBL(MemoryStream DataStream)
        {
            try
            {
                uint CurrentStreamPosition = 0;
                BinaryReader reader = new BinaryReader(DataStream);
                // Always starts at 0, whatever the stream's current position, because the header
                // is expected at the start.
                reader.BaseStream.Seek(CurrentStreamPosition, SeekOrigin.Begin);

                uint SECTION_001 = reader.ReadUInt32();//Version
                byte SECTION_002 = reader.ReadByte();   //1=Compression Flag (0x10)
                byte[] SECTION_003 = reader.ReadBytes(2);   //2=Unknown; Empty (0x00)
                // BinaryReader reads little-endian, and this 32-bit count bounds the entry loop
                // below.
                uint SECTION_004 = reader.ReadUInt32(); //3=Entries Count
                byte[] SECTION_005 = reader.ReadBytes(6);   //6=Unknown; Empty (0x00)

                _GENERIC_STBL_DATA_TYPE _GENERIC_STBL_DATA = new _GENERIC_STBL_DATA_TYPE();

                for (int STBL_ENTRIES = 0; STBL_ENTRIES < SECTION_004; STBL_ENTRIES++)
                {
                    // Each entry is 12 bytes of key and count followed by twice the count in text
                    // bytes, so a count of 4 takes 20 bytes.
                    _GENERIC_STBL_DATA = new _GENERIC_STBL_DATA_TYPE();
                    _GENERIC_STBL_DATA.GUID = reader.ReadUInt64(); //Key
                    uint ENTRY_CHAR_COUNT = reader.ReadUInt32();//Length
                    // The length counts UTF-16 characters, so twice as many bytes are read and
                    // decoded as UTF-16.
                    uint STBL_ENTRY_LENGTH = ENTRY_CHAR_COUNT * 2; //The amount of bytes you will read: two per UTF-16 character, i.e. "this" = 4 characters, 8 bytes.

                    // Only this array's length matters: it sets how many bytes are read, and the
                    // array itself is replaced by the decoded characters.
                    char[] ENTRY_CHARS = new char[STBL_ENTRY_LENGTH];
                    ENTRY_CHARS = System.Text.Encoding.Unicode.GetChars(reader.ReadBytes(ENTRY_CHARS.Length));

                    string EntryText = new string(ENTRY_CHARS);
                    // Every NUL is removed, including embedded ones, not only trailing padding.
                    EntryText = EntryText.Replace("\0", ""); //This determines the correct length of the string -> masively crucial ;)

                    _GENERIC_STBL_DATA.TEXT = EntryText;

                    _STBL_DATA.Add(_GENERIC_STBL_DATA);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
            }
        }
    }
}
