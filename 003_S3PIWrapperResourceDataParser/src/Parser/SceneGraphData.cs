/*
 * Parses a scenegraph resource header: five 32-bit fields, then the internal chunk records, then
 * the external resource records, then a table with each internal chunk's offset and size.
 * GetResourceData, which the stream constructor runs at once, uses Index2 as the internal chunk
 * count and Index1 as the external resource count. Every read goes through the base ReadByte,
 * which seeks to StreamPosition and then advances it, so the fields must be read in this order.
 * Each internal record keeps its own start offset, which lets UpdateInternalChunkInstanceAtOffset
 * overwrite its instance in place.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.IO;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class SceneGraphData : ResourceDataParser
    {

        private uint _Version;
        private uint _DataType;
        private uint _Index3;
        private uint _Index1;
        private uint _Index2;

        /// <summary>
        /// Filled in two passes. Instance, type and group come first, and ChunkOffset and ChunkSize
        /// are set later from the trailing table, matched by index.
        /// </summary>
        private List<ITG_Chunk_Data> _InternalChunks = new List<ITG_Chunk_Data>();
        private List<ITG_ExternalResources> _ExternalResources = new List<ITG_ExternalResources>();

        /// <summary>
        /// Leaves the stream null and both lists empty, and GetResourceData is not run.
        /// </summary>
        public SceneGraphData()
        {
        }

        /// <summary>
        /// A null stream raises an exception that is caught and shown in a message box. The object
        /// is still built, with a null stream and empty lists.
        /// </summary>
        public SceneGraphData(MemoryStream s)
        {
            try
            {
                if (s == null)
                {
                    throw new Exception("The DataStream, cannot be null.");
                }
                __DataStream = s;
                GetResourceData();
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message + "\n\n" + e.StackTrace, "Null Stream", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Writes the 8-byte instance at offset, normally an ITG_Chunk_Data.Offset, and
        /// BitConverter uses the machine's byte order. It writes into the same stream that was
        /// parsed, does not move StreamPosition, and only logs on failure.
        /// </summary>
        public void UpdateInternalChunkInstanceAtOffset(uint offset, ulong Instance)
        {
            try
            {
                BinaryWriter writer = new BinaryWriter(_DataStream);
                writer.BaseStream.Seek(offset, SeekOrigin.Begin);
                writer.Write(BitConverter.GetBytes(Instance));
                writer.Flush();

            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
                return;
            }
            return;
        }

        public MemoryStream DataStream
        {
            get
            {
                return __DataStream;
            }
        }

        /// <summary>
        /// After parsing, this is the position just past the offset/size table, and
        /// UnknownScenegraphFileFormat continues reading from there.
        /// </summary>
        public int CurrentStreamPosition
        {
            get
            {
                return StreamPosition;
            }
        }

        /// <summary>
        /// Returns null instead of an empty list when no internal chunks were read, and logs a
        /// message, so callers must check for null.
        /// </summary>
        public List<ITG_Chunk_Data> InternalChunks
        {
            get
            {
                try
                {
                    if (_InternalChunks.Count <= 0)
                    {
                        throw new NullReferenceException("InternalChunks Count is Zero.");
                    }
                    return this._InternalChunks;
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.Message + "\t" + e.StackTrace);
                    return null;
                }
            }
        }

        /// <summary>
        /// Like InternalChunks, returns null instead of an empty list when nothing was read.
        /// </summary>
        public List<ITG_ExternalResources> ExternalResources
        {
            get
            {
                try
                {
                    if (_ExternalResources.Count <= 0)
                    {
                        throw new NullReferenceException("ExternalResources Count is Zero.");
                    }
                    return this._ExternalResources;
                }
                catch (Exception e)
                {
                    Console.WriteLine(e.Message + "\t" + e.StackTrace);
                    return null;
                }
            }
        }

        public uint Version
        {
            get { return _Version; }
            internal set { _Version = value; }
        }

        public uint DataType
        {
            get { return _DataType; }
            internal set { _DataType = value; }
        }

        public uint Index3
        {
            get { return _Index3; }
            internal set { _Index3 = value; }
        }

        public uint Index1
        {
            get { return _Index1; }
            internal set { _Index1 = value; }
        }

        public uint Index2
        {
            get { return _Index2; }
            internal set { _Index2 = value; }
        }

        internal void GetResourceData()
        {

            string DEBUG_PARSER_NAME = "DEBUG: SCENEGRAPH Parser(): ";

            try
            {

                byte[] Data;
                // A new instance starts at StreamPosition 0, so the header fields sit at offsets
                // 0, 4, 8, 12 and 16, and the header ends at 20.
                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                Version = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                DataType = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                Index3 = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                Index1 = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                Index2 = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                int Inc = 0;

                ITG_Chunk_Data _InternalChunks = new ITG_Chunk_Data();
                // Each internal record is 16 bytes: instance, then type, then group. With Index2 =
                // 2, the records sit at 20 and 36, and with Index1 = 1 the external record follows
                // at 52.
                for (Inc = 0; Inc < Index2; Inc++)
                {
                    _InternalChunks = new ITG_Chunk_Data();
                    // Recorded before any read, so the offset points at the instance field where
                    // the record starts.
                    _InternalChunks.Offset = (uint)StreamPosition;

                    Data = ReadByte(StreamPosition, CustomDataTypes.QWORD, __DataStream);
                    _InternalChunks.I64 = CONVERT_QWORD_BYTEARRAY_TO_QWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _InternalChunks.TID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _InternalChunks.GID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    this._InternalChunks.Add(_InternalChunks);
                }

                ITG_ExternalResources _ExternalChunks = new ITG_ExternalResources();
                for (Inc = 0; Inc < Index1; Inc++)
                {
                    _ExternalChunks = new ITG_ExternalResources();
                    _ExternalChunks.Offset = (uint)StreamPosition;

                    Data = ReadByte(StreamPosition, CustomDataTypes.QWORD, __DataStream);
                    _ExternalChunks.I64 = CONVERT_QWORD_BYTEARRAY_TO_QWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _ExternalChunks.TID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    _ExternalChunks.GID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    this._ExternalResources.Add(_ExternalChunks);

                    Console.WriteLine(DEBUG_PARSER_NAME + "External Resource: Type: 0x" + _ExternalChunks.TID.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "External Resource: Group: 0x" + _ExternalChunks.GID.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "External Resource: Instance: 0x" + _ExternalChunks.I64.ToString("X16") + "\n");
                    // DoEvents processes pending window messages after each record, so UI handlers
                    // can run while parsing is still in progress.
                    Application.DoEvents();
                }

                // The table holds one 8-byte offset/size pair per internal chunk. In the example
                // above it spans 68 to 84, leaving StreamPosition at 84.
                for (Inc = 0; Inc < Index2; Inc++)
                {
                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    this._InternalChunks[Inc].ChunkOffset = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Data = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    this._InternalChunks[Inc].ChunkSize = CONVERT_DWORD_BYTEARRAY_TO_DWORD(Data);

                    Console.WriteLine(DEBUG_PARSER_NAME + "Internal Chunk: Offset: 0x" + this._InternalChunks[Inc].ChunkOffset.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "Internal Chunk: Size: 0x" + this._InternalChunks[Inc].ChunkSize.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "Internal Chunk: Type: 0x" + this._InternalChunks[Inc].TID.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "Internal Chunk: Group: 0x" + this._InternalChunks[Inc].GID.ToString("X8"));
                    Console.WriteLine(DEBUG_PARSER_NAME + "Internal Chunk: Instance: 0x" + this._InternalChunks[Inc].I64.ToString("X16"));

                    Application.DoEvents();
                }

            }
            catch (Exception e)
            {
                // A failure stops parsing but keeps the records already added. The lists may then
                // be partly filled, with ChunkOffset and ChunkSize still 0.
                Console.WriteLine(e.Message + "\n\n" + e.StackTrace);
            }
        }
    }
}
