/*
 * Reads an OBJK resource from a memory stream in one forward pass. The fields come in this order:
 * a version that must equal 7, the TGI offset and size, a byte-counted list of component hashes, a
 * byte-counted list of named nodes, one trailing byte, and finally the TGI block list through the
 * base class. Every field is read at the current StreamPosition, so the reads only work in this
 * order. A static table pairs sixteen component hashes with names and is rebuilt by each
 * constructor. UpdateTGIBlockAtIndex writes a new type, group and instance into the stream and
 * then into the parsed list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;


namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class OBJKParser:ResourceDataParser
    {
        //=================
        //PUBLIC PROPERTY
        //=================
        
        public MemoryStream DataStream 
        {
            get { return __DataStream; }
        }

        //-----------------
        //INITALISE class
        //-----------------
        public OBJKParser()
        {
            // This form only prepares an empty stream and the hash table; nothing is parsed.
            __DataStream = new System.IO.MemoryStream();
            initkComponentHashList();
        }

        //---------------
        //INITALISE clss
        //---------------
        public OBJKParser(MemoryStream s)
        {
            // Exceptions here are only logged to the console, so a null or bad stream still yields
            // an object. With a null stream, __DataStream is never assigned and the hash table is
            // not rebuilt.
            try
            {
                if (s == null)
                {
                    throw new Exception("The DataStream, cannot be null.");
                }

                // The stream must be set before GetResourceData runs, since every read takes
                // __DataStream.
                __DataStream = s;
                initkComponentHashList();
                GetResourceData();
            }
            catch (Exception E)
            {
                System.Console.WriteLine(E.Message + "\n\n" + E.StackTrace);
            }
        }
        

        

        //--------------------------
        //Init kComponent Hash List
        //--------------------------
        private static List<kComponentHashType> _kComponentHashTable = new List<kComponentHashType>();
        /// <summary>
        /// Static and shared by all instances, so each constructor clears and refills the one list.
        /// The read-only wrapper is created once over that same list, so it shows each refill
        /// rather than a snapshot.
        /// </summary>
        public static IList<kComponentHashType> kComponentHashTable = _kComponentHashTable.AsReadOnly();
        private void initkComponentHashList()
        {
            // Clearing first keeps the table at sixteen entries however many parsers are created;
            // without it each new instance would append sixteen more.
            _kComponentHashTable.Clear();
            
            kComponentHashType t = new kComponentHashType();
            t.kComponentHash = 3994535597;
            t.kComponentHashName = "kAnimationComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 2161712798;
            t.kComponentHashName = "kEffectComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 3355914538;
            t.kComponentHashName = "kFootprintComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 3664531709;
            t.kComponentHashName = "kLightingComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 1176052424;
            t.kComponentHashName = "kLocationComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 1720961203;
            t.kComponentHashName = "kLotObjectComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 693430068;
            t.kComponentHashName = "kModelComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 445639444;
            t.kComponentHashName = "kPhysicsComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 988391655;
            t.kComponentHashName = "kSacsComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 588739736;
            t.kComponentHashName = "kScriptComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 577793786;
            t.kComponentHashName = "kSimComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 787604481;
            t.kComponentHashName = "kSlotComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 1639788924;
            t.kComponentHashName = "kSteeringComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 1422622395;
            t.kComponentHashName = "kTransformComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 3322072369;
            t.kComponentHashName = "kTreeComponent";
            _kComponentHashTable.Add(t);

            t = new kComponentHashType();
            t.kComponentHash = 1353961852;
            t.kComponentHashName = "kVisualStateComponent";
            _kComponentHashTable.Add(t);

            // Sorted with the type's comparer after all adds, so the table's final order is set by
            // that comparer, not by the order of the adds above.
            _kComponentHashTable.Sort(kComponentHashType.kComponentHashComparer);

        }
        
        
        
        
        

        
        //=================
        //PUBLIC FUNCTIONS
        //===================
        private List<_kComponentType> _kComponentHashes = new List<_kComponentType>();
        /// <summary>
        /// Filled in stream order by GetResourceData; each entry keeps the stream offset where its
        /// hash starts.
        /// </summary>
        public IList<_kComponentType> kComponentHashes
        {
            get { return _kComponentHashes.AsReadOnly(); }
        }

        private uint _Version;
        public uint Version
        {
            get { return _Version; }
        }

        private uint _TGIOffset;
        public uint TGIOffset
        {
            get { return _TGIOffset; }
        }

        private uint _TGISize;
        public uint TGISize
        {
            get { return _TGISize; }
        }

        /// <summary>
        /// Wraps the base class's list read-only, so callers cannot add or remove entries.
        /// </summary>
        public IList<TGIBlockListType> TGIBlockList
        {
            get { return _TGIBlockList.AsReadOnly(); }
        }

        public int TGIBlockCount()
        {
            return _TGIBlockCount();
        }



        public void UpdateTGIBlockAtIndex(int? Index, string Replacement_TID, string Replacement_GID, string Replacement_I64)
        {
            // These argument checks sit outside the try block. Failures inside the try are logged
            // and passed on to the caller.
            if (!Index.HasValue)
            {
                throw new System.ArgumentOutOfRangeException("Index must refer to a element in the TGI Block List.");
            }
            if (Replacement_TID == null || Replacement_GID == null || Replacement_I64 == null)
            {
                throw new System.ArgumentNullException("Replacment: Neither TID, GID, nor I64 cab be null.");
            }
            if (Replacement_TID == "" || Replacement_GID == "" || Replacement_I64 == "")
            {
                throw new System.ArgumentException("Replacment: Neither TID, GID, nor I64 cab be an empty string.");
            }
            try
            {
                // Hex text is parsed with base 16, so an optional 0x prefix is accepted. A bad
                // digit or too large a value throws FormatException or OverflowException, which
                // the catch logs and rethrows. BitConverter lays bytes out in machine order,
                // little-endian on common platforms, so TID 1A2B3C4D becomes 4D 3C 2B 1A.
                byte[] TID = BitConverter.GetBytes(Convert.ToUInt32(Replacement_TID, 16));
                byte[] GID = BitConverter.GetBytes(Convert.ToUInt32(Replacement_GID, 16));
                byte[] I64 = BitConverter.GetBytes(Convert.ToUInt64(Replacement_I64, 16));
                // Builds the 16-byte record as TID, GID, I64 in that order (4 + 4 + 8 bytes) to
                // overwrite the entry in place.
                byte[] DataToWrite = new byte[TID.Length + GID.Length + I64.Length];
                
                System.Buffer.BlockCopy(TID, 0, DataToWrite, 0, TID.Length);
                System.Buffer.BlockCopy(GID, 0, DataToWrite, TID.Length, GID.Length);
                System.Buffer.BlockCopy(I64, 0, DataToWrite, TID.Length + GID.Length, I64.Length);
                // Writing starts at the entry's TGIIndex. An index outside the list throws
                // ArgumentOutOfRangeException here, before anything is written.
                System.Nullable<uint> WriteFromPosition = (uint)_TGIBlockList[Index.Value].TGIIndex;

                // The in-memory entry changes only after WriteByte reports success, so the list
                // and the stream stay in step.
                if (WriteByte(DataToWrite, WriteFromPosition, __DataStream) == true)
                {
                    _TGIBlockList[Index.Value].TID = (uint)Convert.ToUInt32(Replacement_TID, 16);
                    _TGIBlockList[Index.Value].GID = (uint)Convert.ToUInt32(Replacement_GID, 16);
                    _TGIBlockList[Index.Value].I64 = (ulong)Convert.ToUInt64(Replacement_I64, 16);
                }
                else
                {
                    throw new Exception("An unexpected error occured while writing the stream.  Please check the inner exception.");
                }


            }
            catch (Exception E)
            {
                // Logs the failure, then rethrows it with its original stack.
                System.Console.WriteLine(E.Message + "\n\n" + E.StackTrace);
                throw;
            }
        }







        //======================
        //GET RESOURCE DATA
        //======================
        protected void GetResourceData()
        {
            string DEBUG_FUNCTION_NAME_STRING_LABEL = "DEBUG: OBJK Parser(): ";
            // Every failure below is caught and logged at the end. Parsing therefore stops at the
            // first bad field, and whatever was read before it stays in the fields and lists.
            try
            {
                byte[] ByteData;

                //------
                //Read the 4-byte Version at the beginning (0x00) of the resource.
                //ONLY V7.0 is accepted.
                //------  
                ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                _Version = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);
                // Any version other than 7 stops the parse before the offsets are read.
                if (_Version != 0x000007)
                {
                    throw new Exception("Error Expected: Version 0x00000007 Got: 0x" + _Version.ToString("X8"));
                }


                //---
                //Read the 4-byte TGI offset value that is 4-bytes away from the Version that we just read.
                //---
                ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                _TGIOffset = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);

                System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + "TGIOffset - 0x" + _TGIOffset.ToString("X8") + "\n");

                //----
                //Read the 4-byte TGI size that is another 4-bytes away from the TGI offset/
                //----
                ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                _TGISize = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);
                System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + "TGIOffset - 0x" + _TGISize.ToString("X8") + "\n");

                //--------------
                //Read the 1-byte count which indicates the number of DWORD values we need to read until we reach
                //The end of the kComponent list.
                //------------------
                int kComponentCount = 0;
                int i = 0;

                // The count is a single byte, so at most 255 component hashes follow; a count of 3
                // means three DWORD hashes, twelve bytes.
                ByteData = ReadByte(this.StreamPosition, CustomDataTypes.BYTE, __DataStream);
                kComponentCount = ByteData[0];


                //----------------
                //READ EACH kComponentHash
                //-----------------
                _kComponentType component = new _kComponentType();
                for (i = 0; i < kComponentCount; i++) //read each component hash.
                {
                    // A fresh object on each pass, so every list entry is a separate instance.
                    component = new _kComponentType();

                    //set the offset to the child node
                    component.kComponentHashIndex = this.StreamPosition;

                    //Read kComponentHash
                    ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    component.kComponentHash = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);

                    //Add to list
                    _kComponentHashes.Add(component);
                }


                //-----------
                //GET NODE NAME COUNT
                //-------------
                int NodeNameCount = 0;
                i = 0;
                int j = 0;

                ByteData = ReadByte(StreamPosition, CustomDataTypes.BYTE, __DataStream);
                // Another single-byte count, so 0 to 255 nodes follow.
                NodeNameCount = ByteData[0];

                //----------------
                //READ EACH NODE
                //------------
                for (i = 0; i < NodeNameCount; i++)
                {
                    /* 
                     * This first section below reads the node-name, along with its length.
                     * Each Node-Name is preceeded by a 4-byte DWORD, which holds the length of the name, the node-name
                     * begins immidiately after the length.
                     */

                    /* lenght of node-name is 4-bytes, same thing as a DWORD value. */
                    uint NodeNameLength = 0;
                    ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                    NodeNameLength = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);
                    // The bound is the whole stream length, so an impossible length fails here
                    // rather than allocating a huge array; the outer catch then logs it.
                    if (NodeNameLength > __DataStream.Length)
                    {
                        throw new Exception("Error: Node name length 0x" + NodeNameLength.ToString("X8") + " exceeds the resource size.");
                    }

                    /* Stored in a char[], we then convert it to a string for viewing. */
                    char[] nodename = new char[NodeNameLength];
                    // One byte per character, each byte taken as the char with the same code, so a
                    // length of 4 yields a four-character name.
                    for (j = 0; j < nodename.Length; j++)
                    {
                        ByteData = ReadByte(StreamPosition, CustomDataTypes.BYTE, __DataStream);
                        nodename[j] = (char)ByteData[0];
                    }
                    string nodenameString = new String(nodename);
                    System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + nodenameString + "\n");








                    /*
                     * This section after the node-name, is a byte that tells us more information about the node.
                     * 
                     * 0x00 and 0x03: another name follows, preceded by its 4-byte length.
                     * 0x01 and 0x02: a 4-byte index follows.
                     * Any other value: nothing more is read for this node.
                     */


                    int NodeTypeByte = -1; //our checker node.
                    ByteData = ReadByte(StreamPosition, CustomDataTypes.BYTE, __DataStream);
                    NodeTypeByte = ByteData[0];
                    System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + "ByteType: " + NodeTypeByte + "\n");
                    // Whatever the type byte, reading must end just past this node's own fields so
                    // that the next node's length is read from the right place.
                    switch (NodeTypeByte)
                    {
                        case 0x03:
                        case 0x00:
                            {
                                uint subNodeNameLength = 0;
                                ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                                subNodeNameLength = CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData);
                                // Same bound as for the node-name length.
                                if (subNodeNameLength > __DataStream.Length)
                                {
                                    throw new Exception("Error: Node name length 0x" + subNodeNameLength.ToString("X8") + " exceeds the resource size.");
                                }

                                /* Stored in a char[], we then convert it to a string for viewing. */
                                char[] subNodename = new char[subNodeNameLength];
                                for (j = 0; j < subNodename.Length; j++)
                                {
                                    ByteData = ReadByte(StreamPosition, CustomDataTypes.BYTE, __DataStream);
                                    subNodename[j] = (char)ByteData[0];
                                }
                                string subNodenameString = new String(subNodename);

                                System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + subNodenameString + "\n");
                            }
                            break;


                        case 0x02:
                        case 0x01:
                            {
                                //---------
                                //READ kComponentIndex
                                //---------
                                ByteData = ReadByte(StreamPosition, CustomDataTypes.DWORD, __DataStream);
                                // The index is only printed, but reading it still moves past its
                                // four bytes.
                                System.Console.WriteLine(DEBUG_FUNCTION_NAME_STRING_LABEL + "Index: 0x" + CONVERT_DWORD_BYTEARRAY_TO_DWORD(ByteData).ToString("X8") + "\n");
                            }
                            break;
                    }
                }
                // One more byte follows the last node and is read before the TGI list.
                ByteData = ReadByte(StreamPosition, CustomDataTypes.BYTE, __DataStream);
                int NodeNameIndex = ByteData[0];

                // Called last, after every field above has been read from the stream.
                ReadTGIBlockList();

                
                
            }
            catch (Exception E)
            {
                System.Console.WriteLine(E.Message + "\n\n" + E.StackTrace);
            }
        }
    }

}
