/*
 * Parses a VPXY resource held in a MemoryStream and lets callers overwrite 16-byte TGI records in
 * place. The stream constructor passes the stream to GetResourceData, which builds SceneGraphData
 * over it, checks that the first internal chunk is named VPXY, then reads the header, the entry
 * list and the hash fields in file order before calling ReadTGIBlockList. The parsed values and
 * the TGI block list are exposed through read-only accessors. UpdateTGIBlockAtIndex edits both the
 * stream bytes and the matching list entry, so it needs a stream that has already been parsed.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class VPXYParser : ResourceDataParser
    {
        #region Attributes

        /// <summary>
        /// Filled by GetResourceData; stays null when the parameterless constructor is used,
        /// because nothing is parsed then.
        /// </summary>
        internal SceneGraphData _SceneGraph;

        private uint _CHUNK_NAME_MAGIC;
        /// <summary>
        /// Empty until GetResourceData reads the first chunk's name; parsing goes on only if this
        /// becomes VPXY.
        /// </summary>
        private string _CHUNK_NAME = "";

        private uint _Version;

        /// <summary>
        /// Read from the header right after the version; here they are only exposed through the
        /// accessors.
        /// </summary>
        private uint _TGIOffset;
        private uint _TGISize;

        #endregion

        #region Constructors

        /// <summary>
        /// Starts from an empty stream and parses nothing, so SceneGraph stays null and every
        /// header value stays zero.
        /// </summary>
        public VPXYParser()
            : base()
        {
            __DataStream = new MemoryStream();
        }

        public VPXYParser(MemoryStream s)
            : base()
        {
            // A null stream, or any exception that escapes parsing, is shown in an error box
            // rather than thrown, so the caller still gets an object that may be only partly
            // filled.
            try
            {
                if (s == null) throw new Exception("The DataStream, cannot be null.");
                __DataStream = s;
                GetResourceData();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace, "Null Stream", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion

        #region Accessors

        public MemoryStream DataStream
        {
            get { return this.__DataStream; }
        }

        public SceneGraphData SceneGraph
        {
            get { return this._SceneGraph; }
        }

        public uint Version
        {
            get { return this._Version; }
        }

        public uint VPXY_MAGIC
        {
            get { return this._CHUNK_NAME_MAGIC; }
        }

        public string VPXY_STRING
        {
            get { return this._CHUNK_NAME; }
        }

        public uint TGIOffset
        {
            get { return this._TGIOffset; }
        }

        public uint TGISize
        {
            get { return this._TGISize; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Writes 16 bytes at the absolute offset: 8 bytes of instance, then 4 of type, then 4 of
        /// group, each in BitConverter's byte order. For offset 0x40 the bytes land at 0x40 to
        /// 0x4F. This order differs from UpdateTGIBlockAtIndex, which writes type, group, then
        /// instance.
        /// </summary>
        public void UpdateInternalChunkInstanceAtOffset(uint offset, ulong instance, uint type, uint group)
        {
            // Works on _DataStream, not __DataStream; the writer is flushed but never closed, so
            // the stream stays open.
            BinaryWriter writer = new BinaryWriter((Stream)_DataStream);

            //Seek to the offset.
            writer.BaseStream.Seek((long)offset, SeekOrigin.Begin);
            //InstanceID, little endian
            writer.Write(BitConverter.GetBytes(instance));
            //TypeID, little endian
            writer.Write(BitConverter.GetBytes(type));
            //GroupID, little endian
            writer.Write(BitConverter.GetBytes(group));
            //Flush the writer.
            writer.Flush();
        }

        /// <summary>
        /// Callers can read entries but cannot add or remove them; UpdateTGIBlockAtIndex is the
        /// path that changes entry values.
        /// </summary>
        public System.Collections.Generic.IList<TGIBlockListType> TGIBlockList
        {
            get { return this._TGIBlockList.AsReadOnly(); }
        }

        public int TGIBlockCount()
        {
            return this._TGIBlockCount();
        }

        public void UpdateTGIBlockAtIndex(int? Index, string Replacement_TID, string Replacement_GID, string Replacement_I64)
        {
            // These argument checks sit outside the try, so they reach the caller as exceptions,
            // while failures later in the method do not.
            if (!Index.HasValue)
                throw new ArgumentOutOfRangeException("Index must refer to a element in the TGI Block List.");
            if (Replacement_TID == null || Replacement_GID == null || Replacement_I64 == null)
                throw new ArgumentNullException("Replacment: Neither TID, GID, nor I64 cab be null.");
            if (Replacement_TID == "" || Replacement_GID == "" || Replacement_I64 == "")
                throw new ArgumentException("Replacment: Neither TID, GID, nor I64 cab be an empty string.");

            try
            {
                // Each string is parsed as base 16; for example, TID "1A" gives the bytes 1A 00 00
                // 00 on a little-endian machine. A value too large for its type throws
                // OverflowException, which ends up in the message box.
                byte[] tid_bytes = BitConverter.GetBytes(Convert.ToUInt32(Replacement_TID, 16));
                byte[] gid_bytes = BitConverter.GetBytes(Convert.ToUInt32(Replacement_GID, 16));
                byte[] ins_bytes = BitConverter.GetBytes(Convert.ToUInt64(Replacement_I64, 16));

                // The layout is TID (4) + GID (4) + I64 (8) = 16 bytes, merged first so the whole
                // record goes out in a single write.
                byte[] merged_bytes = new byte[tid_bytes.Length + gid_bytes.Length + ins_bytes.Length];
                Buffer.BlockCopy(tid_bytes, 0, merged_bytes, 0, tid_bytes.Length);
                Buffer.BlockCopy(gid_bytes, 0, merged_bytes, tid_bytes.Length, gid_bytes.Length);
                Buffer.BlockCopy(ins_bytes, 0, merged_bytes, tid_bytes.Length + gid_bytes.Length, ins_bytes.Length);

                // The entry's TGIIndex serves as the absolute byte position of its record; an
                // Index outside the list throws here and is reported by the message box.
                uint? byte_pos = (uint)this._TGIBlockList[Index.Value].TGIIndex;

                if (this.WriteByte(merged_bytes, byte_pos, this.__DataStream) == true)
                {
                    // The list entry changes only after the write reports success, which keeps the
                    // list and the stream matched; the strings are parsed a second time here.
                    this._TGIBlockList[Index.Value].TID = Convert.ToUInt32(Replacement_TID, 16);
                    this._TGIBlockList[Index.Value].GID = Convert.ToUInt32(Replacement_GID, 16);
                    this._TGIBlockList[Index.Value].I64 = Convert.ToUInt64(Replacement_I64, 16);
                    return;
                }
                else
                {
                    throw new Exception("An unexpected error occured while writing the stream.  Please check the inner exception.");
                }
            }
            catch (Exception ex)
            {

                // Errors are shown and swallowed, so the method returns normally; if the failure
                // came before or during the write, the entry is left unchanged.
                MessageBox.Show("Message: \t" + ex.Message +
                    "\n\nStack Trace: \t" + ex.StackTrace +
                    "\n\nInner Exception: \t" + ex.InnerException +
                    "\n\nSource: \t" + ex.Source +
                    "\n\nData: \t" + ex.Data);
            }
        }

        #endregion

        /// <summary>
        /// Each read takes the current StreamPosition, so the order of reads must match the field
        /// order in the data; moving one read shifts every field after it.
        /// </summary>
        protected void GetResourceData()
        {
            String debugOut = "DEBUG: VPXY Parser(): ";

            try
            {
                this._SceneGraph = new SceneGraphData(this.__DataStream);
                // Parsing continues from wherever SceneGraphData stopped reading.
                this.StreamPosition = this._SceneGraph.CurrentStreamPosition;

                // The chunk name is read at the first internal chunk's own offset, while the reads
                // after it use StreamPosition.
                byte[] buffer = this.ReadByte((int)this.SceneGraph.InternalChunks[0].ChunkOffset, CustomDataTypes.DWORD, this.__DataStream);
                Int32 so;

                this._CHUNK_NAME_MAGIC = System.BitConverter.ToUInt32(Utility.HexEncoding.GetBytes(CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer).ToString("X8"), out so), 0);

                // The name is built from the hex text of _CHUNK_NAME_MAGIC, so the magic and the
                // name always agree.
                this._CHUNK_NAME = CONVERT_HEXSTRING_TO_ASCII(Utility.HexEncoding.GetBytes(this._CHUNK_NAME_MAGIC.ToString("X8"), out so));

                // Any other name stops parsing; the catch below only logs it, so the version, the
                // TGI fields and the block list stay unread.
                if (this._CHUNK_NAME != "VPXY")
                    throw new Exception("Error Expected: VPXY Got " + this._CHUNK_NAME);

                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                this._Version = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);

                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                this._TGIOffset = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);

                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                this._TGISize = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);


                int nextByte = 0;
                int type = -1;
                // The count is a single byte, so at most 255 entries follow.
                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                nextByte = (Int32)buffer[0];

                for (int i = 0; i < nextByte; i++)
                {
                    buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                    type = (Int32)buffer[0];

                    // A type 0 entry takes six more bytes (two bytes and a DWORD) and a type 1
                    // entry takes four; any other type reads nothing more, so the next byte is
                    // taken as the following entry's type.
                    switch (type)
                    {
                        case 0x00:
                            {
                                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                                byte msIndex = (Byte)buffer[0];

                                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                                byte count = (Byte)buffer[0];

                                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                                UInt32 tgiIndex = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);


                                Console.WriteLine(debugOut + "Position: " + this.StreamPosition.ToString("X2"));
                                Console.WriteLine(debugOut + "i: " + i);
                                Console.WriteLine(debugOut + "TYPE: 00 - index of linked resources");
                                Console.WriteLine(debugOut + "msIndex: " + msIndex);
                                Console.WriteLine(debugOut + "count: " + count);
                                Console.WriteLine(debugOut + "tgiIndex: " + tgiIndex.ToString("X8") + "\n");
                            }
                            break;


                        case 0x01:
                            {

                                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                                UInt32 id = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);

                                Console.WriteLine(debugOut + "Position: " + this.StreamPosition.ToString("X2"));
                                Console.WriteLine(debugOut + "i: " + i);
                                Console.WriteLine(debugOut + "TYPE: 01 - index of model parts");
                                Console.WriteLine(debugOut + "iD: " + id.ToString("X8") + "\n");


                            }
                            break;
                    }
                }

                //Get TGI hash Index
                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                Byte _tgiHashIndex = (Byte)buffer[0];

                // A fixed block of six DWORDs follows the hash index byte, then one more DWORD and
                // a flag byte.
                UInt32[] BadDataHash = new UInt32[6];
                for (int i = 0; i < BadDataHash.Length; i++)
                {
                    buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                    BadDataHash[i] = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);
                }

                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                UInt32 attachedhash = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);

                buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.BYTE, this.__DataStream);
                Byte noUsername = (Byte)buffer[0];

                // When the flag is 1, one extra DWORD follows; for any other value,
                // ReadTGIBlockList starts right after the flag byte.
                if (noUsername == 0x01)
                {
                    buffer = this.ReadByte(this.StreamPosition, CustomDataTypes.DWORD, this.__DataStream);
                    UInt32 tgihash = this.CONVERT_DWORD_BYTEARRAY_TO_DWORD(buffer);
                }


                // This runs only if every read above succeeded, since any exception jumps straight
                // to the catch.
                this.ReadTGIBlockList();
            }
            catch (Exception ex)
            {
                // Errors go only to the console, so a failed parse keeps whatever fields were
                // already set and the constructor does not see the failure.
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

    }
}
