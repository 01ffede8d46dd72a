/*
 * Builds and reads string-table resources that hold one catalog name and one description, kept for
 * every STBL_LANG_ID language. The constructor makes one _LANG_ID_TYPE per language and, when
 * given a stream, parses it with ReadSTBL. The Catalog properties then read from the first entry
 * and write to all entries. CreateSTBLResource gives every entry a new stream and writes
 * WriteSTBLHeader's 17-byte header followed by WriteEntry's two entries, all through UpdateData,
 * which returns the next offset. ReadSTBL, ReadData and UpdateData log errors to the console and
 * carry on, while CreateSTBLResource logs and rethrows.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class CatalogParser
    {
        /// <summary>
        /// Together with USING_DEFAULT_LANGUAGE it gates CreateSTBLResource: writing happens only
        /// while this is false and that flag is true.
        /// </summary>
        private bool USING_MULTIPLE_LANG_IDS = false;

        /// <summary>
        /// Holds one entry per STBL_LANG_ID member, 23 in all, in enum order, so index 0 is
        /// English; every Catalog property getter reads index 0.
        /// </summary>
        private List<_LANG_ID_TYPE> _LANG_ID = new List<_LANG_ID_TYPE>();

        private bool USING_DEFAULT_LANGUAGE = true;

        /// <summary>
        /// The entries are created before the stream branch because ReadSTBL is passed
        /// _LANG_ID[0].DataStream and its setters loop over the filled list.
        /// </summary>
        public CatalogParser(MemoryStream DataStream)
        {
            _LANG_ID_TYPE _type;

            foreach (var enumMember in Enum.GetValues(typeof(STBL_LANG_ID)))
            {
                _type = new _LANG_ID_TYPE();
                _type.LANG_ID = (STBL_LANG_ID)enumMember;
                _LANG_ID.Add(_type);
            }

            // A null stream gives each language its own empty stream and reads nothing, so names
            // stay null and IDs stay zero until they are set.
            if (DataStream == null)
            {
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].DataStream = new MemoryStream();
                }
            }
            else
            {
                // Every entry holds the same stream instance until CreateSTBLResource swaps each
                // one for a separate new stream.
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].DataStream = DataStream;
                }

                // Parsing assigns through the Catalog setters, so the parsed name, description and
                // IDs are copied into every language entry.
                ReadSTBL(_LANG_ID[0].DataStream);
            }
            
            USING_DEFAULT_LANGUAGE = true;
            USING_MULTIPLE_LANG_IDS = false;
        }

        /// <summary>
        /// The two enums are matched by member name, not by value. An unknown code or a name found
        /// in only one enum returns 0, which is English.
        /// </summary>
        private STBL_LANG_ID ConvertInstallerLangIDToGameLanguageID(UInt16 _INSTALLER_LANG_ID)
        {
            string installerLanguageName = "";
            byte convertedLangID = 0;

            // Finds the installer member whose value equals the code and keeps its name; an
            // unlisted code matches nothing and the result stays 0.
            foreach (var enumMember in Enum.GetValues(typeof(INSTALLER_LANG_ID)))
            {
                if ((ushort)enumMember == _INSTALLER_LANG_ID)
                {
                    installerLanguageName = Enum.GetName(typeof(INSTALLER_LANG_ID), (ushort)enumMember);
                }
            }

            // Example: 0x40C gives the name French, which matches STBL_LANG_ID.French, value 7.
            // 0x409 gives ENG_US, which matches no name, so the result is 0.
            foreach (string gamelanguageid in Enum.GetNames(typeof(STBL_LANG_ID)))
            {
                if (gamelanguageid == installerLanguageName)
                {
                    foreach (byte member in Enum.GetValues(typeof(STBL_LANG_ID)))
                    {
                        if (Enum.GetName(typeof(STBL_LANG_ID), member) == installerLanguageName)
                        {
                            convertedLangID = member;
                        }
                    }
                }
            }

            return (STBL_LANG_ID)convertedLangID;
        }

        /// <summary>
        /// Returns the live list rather than a copy, so changes a caller makes to its entries
        /// change this parser's state.
        /// </summary>
        public List<_LANG_ID_TYPE> ResourceData
        {
            get
            {
                return _LANG_ID;
            }
        }

        /// <summary>
        /// The getter reads only the English entry, and the setter writes every entry. A null value
        /// throws from the cast to UInt64.
        /// </summary>
        public UInt64? CatalogNameGUID
        {
            get { return _LANG_ID[0].NameGUID; }
            set
            {
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].NameGUID = (UInt64)value;
                }
            }
        }

        /// <summary>
        /// Follows the same rule as CatalogNameGUID: it reads the first entry and writes all of
        /// them.
        /// </summary>
        public UInt64? CatalogDescriptionGUID
        {
            get { return _LANG_ID[0].DescGUID; }
            set
            {
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].DescGUID = (UInt64)value;
                }
            }
        }

        /// <summary>
        /// The setter stores the same string reference in each entry. Null is accepted here but is
        /// rejected later by WriteEntry.
        /// </summary>
        public string CatalogName
        {
            get { return _LANG_ID[0].Name; }
            set
            {
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].Name = value;
                }
            }
        }

        public string CatalogDescription
        {
            get { return _LANG_ID[0].Description; }
            set
            {
                for (int i = 0; i < _LANG_ID.Count; ++i)
                {
                    _LANG_ID[i].Description = value;
                }
            }
        }

        /// <summary>
        /// Seeks to offset, writes all of data and returns the stream position after it, which
        /// callers use as the next offset; for example, 8 bytes written at offset 17 return 25. On
        /// any exception it logs and returns 0.
        /// </summary>
        private UInt32 UpdateData(byte[] data, UInt32 offset, MemoryStream DataStream)
        {
            try
            {
                BinaryWriter writer = new BinaryWriter(DataStream);
                writer.BaseStream.Seek(offset, SeekOrigin.Begin);
                writer.Write(data, 0, data.Length);

                return (uint)writer.BaseStream.Position;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                return 0;
            }
        }

        /// <summary>
        /// Reads length bytes from offset into a new array. If the stream ends early, fewer bytes
        /// are filled and the rest stay zero. After logging an exception it returns null.
        /// </summary>
        private byte[] ReadData(UInt32 offset, int length, MemoryStream DataStream)
        {
            try
            {
                byte[] data = new byte[length];
                BinaryReader reader = new BinaryReader(DataStream);
                reader.BaseStream.Seek(offset, SeekOrigin.Begin);
                reader.Read(data, 0, data.Length);
                return data;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Parses the layout that WriteSTBLHeader and WriteEntry produce, starting at offset 0, and
        /// stores both entries through the Catalog setters. An exception, such as the stream ending
        /// early, is logged and stops parsing, and whatever was already set is kept.
        /// </summary>
        private void ReadSTBL(MemoryStream DataStream)
        {
            try
            {
                uint currentPosition = 0;

                BinaryReader reader = new BinaryReader(DataStream);
                reader.BaseStream.Seek(currentPosition, SeekOrigin.Begin);
                // The 17 header bytes (tag, one byte, two bytes, entry count, six bytes) are read
                // to move the reader past them to the first entry.
                UInt32 fourBytes = reader.ReadUInt32();
                byte oneByte = reader.ReadByte();
                UInt16 twoBytes = (ushort)reader.ReadUInt16();
                uint countEntry = reader.ReadUInt32();
                byte[] sixBytes = reader.ReadBytes(6);

                this.CatalogNameGUID = (ulong)reader.ReadUInt64();
                uint nameLength = reader.ReadUInt32();
                // The stored length counts characters, and each character takes two bytes of
                // UTF-16, low byte first; for example, a length of 5 reads 10 bytes for "Chair".
                uint nameLengthSect = nameLength * 2;
                char[] name = new char[nameLengthSect];
                name = Encoding.Unicode.GetChars(reader.ReadBytes(name.Length));
                // Any U+0000 characters are removed from the decoded text.
                this.CatalogName = new string(name).Replace("\0", "");

                this.CatalogDescriptionGUID = (ulong)reader.ReadUInt64();
                uint descriptionLength = reader.ReadUInt32();
                uint descriptionLengthSect = descriptionLength * 2;
                char[] description = new char[descriptionLengthSect];
                description = Encoding.Unicode.GetChars(reader.ReadBytes(description.Length));
                this.CatalogDescription = new string(description).Replace("\0", "");
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Writes the fixed 17-byte header from offset 0: the ASCII tag "STBL", the byte 0x02, a
        /// zero ushort, an entry count of 2 and six zero bytes. It returns 17, the offset of the
        /// first entry.
        /// </summary>
        private uint WriteSTBLHeader(MemoryStream DataStream)
        {
            uint currentPosition = 0;
            DataStream.Seek(currentPosition, SeekOrigin.Begin);

            ASCIIEncoding encoding = new ASCIIEncoding();
            byte[] data = encoding.GetBytes("STBL");
            UpdateData(data, currentPosition, DataStream);
            // Offsets here are advanced by hand rather than taken from UpdateData's return, so a
            // failed write does not reset them to 0.
            currentPosition += 4;

            data = new byte[] { 0x02 };
            UpdateData(data, currentPosition, DataStream);
            currentPosition += 1;

            ushort unknown_02 = 0x00;
            data = BitConverter.GetBytes(unknown_02);
            UpdateData(data, currentPosition, DataStream);
            currentPosition += 2;

            UInt32 totalEntry = 0x00000002; /* 2 entries always (Name & Description) */
            UpdateData(BitConverter.GetBytes(totalEntry), currentPosition, DataStream);
            currentPosition += 4;

            byte[] unknown_03 = new byte[6];
            data = unknown_03;
            UpdateData(data, currentPosition, DataStream);
            currentPosition += 6;

            return currentPosition;
        }

        /// <summary>
        /// Writes the name entry and then the description entry. Each is an 8-byte ID, a 4-byte
        /// character count, then 2 bytes per character, its UTF-16 code unit low byte first. For example, "Chair" takes 8 + 4 + 10 = 22 bytes.
        /// </summary>
        private void WriteEntry(MemoryStream DataStream, UInt32 offset, _LANG_ID_TYPE LANG_ID)
        {
            // Values come from the Catalog properties, which read the English entry, so each
            // language's stream receives the same text and IDs.
            DataStream.Seek(offset, SeekOrigin.Begin);
            int i = 0;

            #region Name Entry

            // A zero name ID throws before anything is written at offset, and the header already
            // in the stream stays there.
            if (this.CatalogNameGUID.Value == (ulong)0 || this.CatalogNameGUID == null)
            {
                throw new InvalidDataException("Catalog Name GUID cannot be null or Zero.");
            }
            else
            {
                if (CatalogName == "" || CatalogName == null)
                {
                    throw new InvalidDataException("Catalog Name cannot be null or an emptry string.");
                }
                else
                {
                    offset = UpdateData(BitConverter.GetBytes(CatalogNameGUID.Value), offset, DataStream);
                    // The length is the count of UTF-16 code units, which ReadSTBL multiplies by
                    // two to get the byte count.
                    UInt32 nameLength = (uint)CatalogName.Length;
                    offset = UpdateData(BitConverter.GetBytes(nameLength), offset, DataStream);

                    // Each character is written as its two UTF-16 bytes, low byte first.
                    for (i = 0; i < nameLength; ++i)
                    {
                        byte[] _namebyteString = BitConverter.GetBytes(CatalogName[i]);
                        offset = UpdateData(_namebyteString, offset, DataStream);
                    }
                }
            }

            #endregion

            #region Description Entry

            // A failure here comes after the name entry has been written, leaving a stream that
            // holds only the header and the name.
            if (this.CatalogDescriptionGUID.Value == (ulong)0 || this.CatalogDescriptionGUID == null)
            {
                throw new InvalidDataException("Catalog Description GUID cannot be null or Zero.");
            }
            else
            {
                if (CatalogDescription == "" || CatalogDescription == null)
                {
                    throw new InvalidDataException("Catalog Description cannot be null or an emptry string.");
                }
                else
                {
                    offset = UpdateData(BitConverter.GetBytes(CatalogDescriptionGUID.Value), offset, DataStream);
                    UInt32 descriptionLength = (uint)CatalogDescription.Length;
                    offset = UpdateData(BitConverter.GetBytes(descriptionLength), offset, DataStream);

                    for (i = 0; i < descriptionLength; ++i)
                    {
                        byte[] _descriptionbyteString = BitConverter.GetBytes(CatalogDescription[i]);
                        offset = UpdateData(_descriptionbyteString, offset, DataStream);
                    }
                }
            }

            #endregion
        }

        /// <summary>
        /// Replaces every entry's stream with a new one holding the header and both entries.
        /// Example: the name "Chair" with a 14-character description gives 17 + 22 + 40 = 79 bytes.
        /// </summary>
        public void CreateSTBLResource()
        {
            try
            {
                // Only the field initializers and the constructor assign these flags, to true and
                // false, so this branch always runs.
                if (USING_DEFAULT_LANGUAGE && !USING_MULTIPLE_LANG_IDS)
                {
                    // An exception stops the loop, is logged and reaches the caller. Languages
                    // after the failing one keep their previous streams.
                    for (int i = 0; i < _LANG_ID.Count; ++i)
                    {
                        _LANG_ID[i].DataStream = new MemoryStream();
                        uint offset = WriteSTBLHeader(_LANG_ID[i].DataStream);
                        WriteEntry(_LANG_ID[i].DataStream, offset, _LANG_ID[i]);
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and then rethrown with its original stack trace.
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                throw;
            }
        }
    }
}
