/*
 * Wraps an object catalog resource whose base class parses the data, while a byte copy kept in
 * MemStream is searched and patched directly. Construction copies the input stream, finds the
 * price and the name and description GUIDs by scanning that copy for their byte patterns, and then
 * reads the TGI block list starting from offset zero. Property setters change the base's fields
 * and call UpdateStream(false), which reserializes the base into a new MemStream and reads the TGI
 * list again. TGI edits go the other way: they patch MemStream in place and then assign it to the
 * base with UpdateStream(true). ReadByte and WriteByte share the StreamPosition cursor, and
 * ReadTGIBlockList advances that cursor as it reads.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

using Microsoft.VisualBasic;
using S3PIWrapper;
using s3pi.Interfaces;

namespace CatalogResource
{
    public class OBJDParser : ObjectCatalogResource
    {
        #region private members
        private uint __ResType;
        /// <summary>
        /// Offset just past the last ReadByte or WriteByte call; ReadTGIBlockList starts reading
        /// here, so it must be zero before a fresh list read.
        /// </summary>
        private int _StreamPosition;
        /// <summary>
        /// Byte copy of the resource; the searches, reads and TGI writes all work on it, and
        /// UpdateStream keeps it and the base in step.
        /// </summary>
        private MemoryStream MemStream;

        /// <summary>
        /// Replaced by a new list on every ReadTGIBlockList call; each entry records the stream
        /// offset where its TID, GID and I64 start.
        /// </summary>
        private List<S3PIWrapper.ResourceDataParser.TGIBlockListType> _TGIBlockList;
        /// <summary>
        /// First offsets where the eight bytes of the name and description GUIDs were found by
        /// GetGUIDIndexes; each starts at zero and keeps its previous value when a search finds
        /// nothing.
        /// </summary>
        private UInt32 _name_guid_index;
        private UInt32 _desc_guid_index;
        /// <summary>
        /// Offset of the first four-byte match for the price, set only when GetPriceIndex finds
        /// one.
        /// </summary>
        private UInt32 _price_index;
        private float _Price;
        /// <summary>
        /// The value "ObjectID" marks that the short name has not yet been derived from
        /// CommonBlock.Name; see ObjectID_Name.
        /// </summary>
        private String _ObjectID_Name = "ObjectID";
        #endregion

        public OBJDParser(MemoryStream s, uint ResourceType)
            : base(0, s)
        {
            try
            {
                // s is checked only after the base constructor has already received it.
                if (s == null) { throw new Exception("The DataStream, cannot be null."); }

                __ResType = ResourceType;
                // ToArray copies the bytes, so writes to MemStream leave the caller's stream
                // untouched; a MemoryStream built over an array this way has a fixed length and
                // cannot grow.
                MemStream = new MemoryStream(s.ToArray(), 0, (int)s.Length);

                this.CatalogWrapper();
            }
            catch (Exception attributeException)
            {
                // Every exception from the check above or from CatalogWrapper ends up in this
                // dialog, and the object keeps only the fields set before the throw.
                System.Windows.Forms.MessageBox.Show(attributeException.Message + "\n\n" + attributeException.StackTrace, "Null Stream", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        #region property getters/setters
        private string DEBUG_PARSER_NAME
        {
            // Shows the cursor as four hex digits, so a position of 42 prints as 0x002A.
            get { return "DEBUG: OBJD Parser() @ Stream Offset: 0x" + MemStream.Position.ToString("X4") + ": "; }
        }

        private int StreamPosition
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

        public System.Collections.Generic.IList<S3PIWrapper.ResourceDataParser.TGIBlockListType> TGIBlocksList
        {
            get
            {
                // Wraps the current list, so callers can't add or remove entries, though the
                // entries themselves stay mutable; a wrapper taken earlier keeps pointing at the
                // old list after ReadTGIBlockList replaces it.
                return _TGIBlockList.AsReadOnly();
            }
        }

        public Int32 TGIBlockCount()
        {
            return _TGIBlockList.Count;
        }

        /// <summary>
        /// Parses three hex strings, overwrites the chosen TGI record in MemStream at its recorded
        /// offset, and then mirrors the change into the list, the base's TGIBlocks and the base
        /// stream. Bad hex, values too big for their type and an index past the list all surface as
        /// exceptions after being logged.
        /// </summary>
        public void UpdateTGIBlockAtIndex(int? Index, String Replacement_TID, String Replacement_GID, String Replacement_I64)
        {
            if (!Index.HasValue) { throw new ArgumentOutOfRangeException("Index must refer to a element in the TGI Block List."); }
            if (Replacement_TID == null || Replacement_GID == null || Replacement_I64 == null) { throw new ArgumentNullException("Replacment: Neither TID, GID, nor I64 cab be null."); }
            if (Replacement_TID == "" || Replacement_GID == "" || Replacement_I64 == "") { throw new ArgumentException("Replacment: Neither TID, GID, nor I64 cab be an empty string."); }

            try
            {
                // Convert with base 16 accepts an optional 0x prefix; BitConverter lays each value
                // out in the machine's byte order, low byte first on little-endian machines.
                Byte[] repTID = BitConverter.GetBytes(Convert.ToUInt32(Replacement_TID, 16));
                Byte[] repGID = BitConverter.GetBytes(Convert.ToUInt32(Replacement_GID, 16));
                Byte[] repI64 = BitConverter.GetBytes(Convert.ToUInt64(Replacement_I64, 16));

                // The 16-byte record holds TID, GID and then I64, the order in which
                // ReadTGIBlockList reads them; an entry recorded at 0x40 gets its TID at 0x40, GID
                // at 0x44 and I64 at 0x48.
                Byte[] arrayCombined = new Byte[repTID.Length + repGID.Length + repI64.Length];
                Buffer.BlockCopy(repTID, 0, arrayCombined, 0, repTID.Length);
                Buffer.BlockCopy(repGID, 0, arrayCombined, repTID.Length, repGID.Length);
                Buffer.BlockCopy(repI64, 0, arrayCombined, repTID.Length + repGID.Length, repI64.Length);

                // A null-valued Index was rejected above; an index past the end of the list throws
                // here and is rethrown by the catch below.
                UInt32? Offset = (UInt32)_TGIBlockList[Index.Value].TGIIndex;

                // The list entry and the base change only after the write reports success; a false
                // result leads to the exception below with both left as they were.
                if (this.WriteByte(arrayCombined, Offset, this.MemStream))
                {
                    // These parses repeat the ones above, which already succeeded, so they cannot
                    // fail here.
                    _TGIBlockList[Index.Value].TID = Convert.ToUInt32(Replacement_TID, 16);
                    _TGIBlockList[Index.Value].GID = Convert.ToUInt32(Replacement_GID, 16);
                    _TGIBlockList[Index.Value].I64 = Convert.ToUInt64(Replacement_I64, 16);
                    // The base gets the same block, so a rebuild from it keeps the change.
                    base.TGIBlocks[Index.Value] = new TGIBlock(0, OnResourceChanged, _TGIBlockList[Index.Value].TID, _TGIBlockList[Index.Value].GID, _TGIBlockList[Index.Value].I64);
                    // Hands the patched MemStream to the base; passing true skips the rebuild, so
                    // the recorded TGI offsets stay as they are.
                    this.UpdateStream(true);
                }
                else { throw new Exception("An unexpected error occured while writing the stream.  Please check the inner exception."); }
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); throw; }
        }

        /// <summary>
        /// Seeks to offset and writes the whole array, leaving StreamPosition just past it. Returns
        /// false instead of throwing on any failure, such as a write past the end of a fixed-size
        /// stream. The writer is not disposed, because disposing it would close Data, which later
        /// calls still use.
        /// </summary>
        private Boolean WriteByte(Byte[] data, UInt32? offset, MemoryStream Data)
        {
            try
            {
                if ((data == null && !offset.HasValue)) { throw new ArgumentNullException("Data must contain the bytes to write to the stream (it cannot be null) and the Offset must refer to a position within the stream."); }
                if (data == null) { throw new ArgumentNullException("Length must be a positive value."); }
                if (!offset.HasValue) { throw new ArgumentNullException("Offset must refer to a position within the stream."); }

                BinaryWriter bw = new BinaryWriter(Data);
                bw.BaseStream.Seek((long)offset.Value, SeekOrigin.Begin);
                bw.Write(data, 0, data.Length);

                this.StreamPosition = (int)bw.BaseStream.Position;

                return true;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return false; }
        }

        /// <summary>
        /// Reads length bytes at offset and moves StreamPosition past them. Lengths 2, 4 and 8 are
        /// decoded as BitConverter integers and passed back as fixed-width hex text run through
        /// HexEncoding.GetBytes, while length 1 takes a hex round trip. A failure or any other
        /// length yields the one-byte array {0}, which the CONVERT_* helpers reject by its length.
        /// </summary>
        private Byte[] ReadByte(int? offset, int? length, MemoryStream Data)
        {
            Byte[] a = new Byte[1];
            a[0] = 0x00;

            try
            {
                if ((!length.HasValue && !offset.HasValue)) { throw new ArgumentNullException("Offset must refer to a position within the stream and the Length must be a positive value."); }
                if (!length.HasValue) { throw new ArgumentNullException("Length must be a positive value."); }
                if (!offset.HasValue) { throw new ArgumentNullException("Offset must refer to a position within the stream."); }

                BinaryReader br = new BinaryReader(Data);
                Byte[] ReturnValue = new Byte[length.Value];

                br.BaseStream.Seek((long)offset.Value, SeekOrigin.Begin);
                // Near the end of the stream Read may return fewer bytes; the slots it does not
                // fill stay zero.
                br.Read(ReturnValue, 0, length.Value);

                this.StreamPosition = (int)br.BaseStream.Position;
                switch (length.Value)
                {
                    case 0x01: { return System.Utility.HexEncoding.GetBytes(System.Utility.HexEncoding.ToString(ReturnValue), out _); }
                    case 0x02: { UInt16 t = BitConverter.ToUInt16(ReturnValue, 0); Byte[] r = System.Utility.HexEncoding.GetBytes(t.ToString("X4"), out _); return r;}
                    // For the four bytes 78 56 34 12, BitConverter gives 0x12345678 on a
                    // little-endian machine, and X8 pads the text to eight digits, here
                    // "12345678".
                    case 0x04: { UInt32 t = BitConverter.ToUInt32(ReturnValue, 0); Byte[] r = System.Utility.HexEncoding.GetBytes(t.ToString("X8"), out _); return r;}
                    case 0x08: { UInt64 t = BitConverter.ToUInt64(ReturnValue, 0); Byte[] r = System.Utility.HexEncoding.GetBytes(t.ToString("X16"), out _); return r;}
                    default: { throw new ArgumentOutOfRangeException("An unknown length type was encountered, if you need a custom type - you try entending the class: ResourceDataParser.CustomDataTypes and add your datatype in the format present in the class."); }
                }
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return a; }
        }

        /// <summary>
        /// Returns the live stream rather than a copy, so writes through it change MemStream
        /// directly.
        /// </summary>
        public MemoryStream DataStream
        {
            get { return MemStream; }
            set
            {
                // The new stream replaces MemStream only when its bytes differ; neither the base
                // nor the TGI list is updated here.
                if (this.DoStreamsDiffer(value))
                {
                    this.MemStream = value;
                }
            }
        }

        public Boolean ObjectNeedsSpecialHandling
        {
            // True when the base lists no materials.
            get { if (this.Materials.Count > 0) return false; else return true; }
        }

        public String CatalogName
        {
            // Returns the stored name with its prefix; ObjectID_Name gives it without the prefix.
            get { return ((ObjectCatalogResource)(this)).CommonBlock.Name; }
            set
            {
                ((ObjectCatalogResource)(this)).CommonBlock.Name = "CatalogObjects/Name:" + value;
                // Caches the bare name so that ObjectID_Name returns it without parsing
                // CommonBlock.Name again.
                _ObjectID_Name = value;
                // Passing false rebuilds MemStream from the base's serialized bytes and reads the
                // TGI offsets again, since a name of another length can move them.
                this.UpdateStream(false);
            }
        }

        public String ObjectID_Name
        {
            get
            {
                if (this._ObjectID_Name == "ObjectID") {
                    // On first use, removes NUL characters and cuts as many leading characters as
                    // the prefix has, whatever they are, so "CatalogObjects/Name:Chair" becomes
                    // "Chair". Remove throws if the name is shorter than the prefix, and a name
                    // that is literally "ObjectID" is derived again on every read.
                    this._ObjectID_Name = ((ObjectCatalogResource)(this)).CommonBlock.Name.Replace("\0", "").Remove(0, "CatalogObjects/Name:".Length);
                    return this._ObjectID_Name;
                }
                else { return this._ObjectID_Name; }
            }
            set { this._ObjectID_Name = value; }
        }

        public String CatalogDesc
        {
            get { return ((ObjectCatalogResource)(this)).CommonBlock.Desc; }
            set
            {
                ((ObjectCatalogResource)(this)).CommonBlock.Desc = "CatalogObjects/Description:" + value;
                this.UpdateStream(false);
            }
        }

        public ulong NameGUID
        {
            // Scans MemStream again for the base's GUIDs and reads a QWORD at the name GUID's
            // offset. When the search succeeds, the bytes read are the ones that matched, so the
            // result equals the base value; otherwise it returns the bytes at the last offset
            // found, or at zero if none was ever found.
            get { GetGUIDIndexes(); var Value = ReadData(this._name_guid_index, S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD); return System.BitConverter.ToUInt64(Value, 0); }
            set
            {
                // The stream is rebuilt from the base, so the GUID lands in its own field even
                // when its old bytes are zero, equal the description GUID or appear earlier.
                ((ObjectCatalogResource)(this)).CommonBlock.NameGUID = value;
                this.UpdateStream(false);
            }
        }

        public ulong DescGUID
        {
            // Same lookup as NameGUID, using the description GUID's offset.
            get { this.GetGUIDIndexes(); var Value = ReadData(this._desc_guid_index, S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD); return System.BitConverter.ToUInt64(Value, 0); }
            set
            {
                ((ObjectCatalogResource)(this)).CommonBlock.DescGUID = value;
                this.UpdateStream(false);
            }
        }

        public float Price
        {
            // Read from and written to the base; the setter then rebuilds MemStream from it.
            get { return ((ObjectCatalogResource)(this)).CommonBlock.Price; }
            set
            {
                ((ObjectCatalogResource)(this)).CommonBlock.Price = value;
                this.UpdateStream(false);
            }
        }

        public uint BuildFlags
        {
            get
            {
                // Each flag property casts the base's enum to an integer and back, and each setter
                // rebuilds MemStream and the TGI list so that the recorded TGI offsets match the
                // new bytes.
                uint r = (uint)base.BuildCategoryFlags;
                return r;
            }
            set
            {
                base.BuildCategoryFlags = (ObjectCatalogResource.BuildCategory)value;
                UpdateStream(false);
            }
        }

        public uint RoomFlags
        {
            get
            {
                uint r = (uint)base.RoomCategoryFlags;
                return r;
            }
            set
            {
                base.RoomCategoryFlags = (ObjectCatalogResource.RoomCategory)value;
                UpdateStream(false);
            }
        }

        public ulong RoomSubFlags
        {
            get
            {
                // The room and function sub-category flags are exposed as 64-bit values, the
                // others as 32-bit values.
                ulong r = ((ulong)(base.RoomSubCategoryFlags));
                return r;
            }
            set
            {
                base.RoomSubCategoryFlags = ((ObjectCatalogResource.RoomSubCategory)value);
                UpdateStream(false);
            }
        }

        public uint FunctionFlags
        {
            get
            {
                uint r = (uint)base.FunctionCategoryFlags;
                return r;
            }
            set
            {
                base.FunctionCategoryFlags = (ObjectCatalogResource.FunctionCategory)value;
                UpdateStream(false);
            }
        }

        public ulong FunctionSubFlags
        {
            get
            {
                ulong r = (ulong)base.FunctionSubCategoryFlags;
                return r;
            }
            set
            {
                base.FunctionSubCategoryFlags = ((ObjectCatalogResource.FunctionSubCategory)value);
                UpdateStream(false);
            }
        }

        public uint PlacementFlags
        {
            get
            {
                uint r = (uint)base.SlotPlacementFlags;
                return r;
            }
            set
            {
                base.SlotPlacementFlags = (ObjectCatalogResource.SlotPlacement)value;
                UpdateStream(false);
            }
        }
        #endregion

        #region main methods
        /// <summary>
        /// This is a wrapper to the otherwise intricate 
        /// logic run when the parser is created.
        /// </summary>
        private void CatalogWrapper()
        {
            // The two scans seek MemStream to the start themselves, but ReadTGIBlockList relies on
            // StreamPosition, which is still zero here because neither scan moves it.
            this.GetPriceIndex();
            this.GetGUIDIndexes();
            ReadTGIBlockList();
        }

        /// <summary>
        /// Finds the first place where the price's four float bytes appear in MemStream; the first
        /// match wins, so identical bytes earlier in the data are chosen over the price field
        /// itself.
        /// </summary>
        private void GetPriceIndex()
        {

            try
            {
                // _Price holds the base value as it was at the time of the search.
                _Price = ((ObjectCatalogResource)(this)).CommonBlock.Price;
                Byte[] PrcByte = BitConverter.GetBytes(this._Price);
                Byte[] In = new Byte[this.MemStream.Length];

                // Seeks to zero before reading so that the whole buffer is filled, wherever the
                // cursor was left.
                MemStream.Seek(0, SeekOrigin.Begin);
                MemStream.Read(In, 0, In.Length);

                uint result = indexof_uint(In, PrcByte);
                if (result != uint.MaxValue) { _price_index = result; }
            }
            catch (Exception attributeException) { Console.WriteLine(attributeException.Message + "\n\n" + attributeException.StackTrace); }
        }

        /// <summary>
        /// Finds both GUIDs the same way, with each scan starting again at the beginning of the
        /// stream; if the two GUIDs are equal, both resolve to the same offset.
        /// </summary>
        private void GetGUIDIndexes()
        {
            try
            {
                ulong NameGUID = ((ObjectCatalogResource)(this)).CommonBlock.NameGUID;
                ulong DescGUID = ((ObjectCatalogResource)(this)).CommonBlock.DescGUID;

                Byte[] PrcByte = BitConverter.GetBytes(NameGUID);
                Byte[] In = new Byte[this.MemStream.Length];

                MemStream.Seek(0, SeekOrigin.Begin);
                MemStream.Read(In, 0, In.Length);

                uint result = indexof_ulong(In, PrcByte);
                if (result != uint.MaxValue) { _name_guid_index = result; }

                PrcByte = BitConverter.GetBytes(DescGUID);
                In = new Byte[MemStream.Length];

                MemStream.Seek(0, SeekOrigin.Begin);
                MemStream.Read(In, 0, In.Length);

                result = indexof_ulong(In, PrcByte);
                if (result != uint.MaxValue) { _desc_guid_index = result; }
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); }
        }

        /// <summary>
        /// Walks from the OBJK index past a counted table: with the index's bytes at 0x100, the
        /// count byte is read at 0x118, a count of 2 moves on by 2 × 0x18 to 0x148, and 9 more
        /// bytes lead to 0x151.
        /// </summary>
        [Obsolete("GetSortFlagIndexes() is obsolete; Just use The Appropriate Property to Get/Set the value")]
        private void GetSortFlagIndexes()
        {
            try
            {
                Byte[] In = new Byte[this.MemStream.Length];

                MemStream.Seek(0, SeekOrigin.Begin);
                MemStream.Read(In, 0, In.Length);

                byte[] PrcBytes;
                uint result, Index = 0x0;
                uint SearchFor = base.OBJKIndex;

                PrcBytes = BitConverter.GetBytes(SearchFor);
                result = indexof_uint(In, PrcBytes);

                if (result != uint.MaxValue)
                {
                    Index = result + 0x04;
                    Index += 0x14;

                    // A null result from ReadData makes p[0] throw, and the catch below logs it.
                    Byte[] p = ReadData(Index, 0x01);
                    int x = 0x0;

                    for (x = 0; x < p[0]; x++)
                    {
                        Index += 0x10 + 0x08;
                    }

                    Index += 0x01 + 0x08;
                }
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); }
        }
        #endregion

        #region indexof methods
        /// <summary>
        /// Returns the first offset where the first four bytes of searchFor appear, or
        /// uint.MaxValue when they don't. A candidate within the last three bytes reads past the
        /// array and throws, and the catch also turns that into uint.MaxValue. Application.DoEvents
        /// runs once per byte, so the UI keeps handling messages during long scans.
        /// </summary>
        internal uint indexof_uint(Byte[] searchIn, Byte[] searchFor)
        {
            int i = 0;
            try
            {
                for (i = 0; i < searchIn.Length; i++)
                {
                    System.Windows.Forms.Application.DoEvents();
                    if (searchIn[i] == searchFor[0])
                        if (searchIn[i + 0x01] == searchFor[0x01])
                            if (searchIn[i + 0x02] == searchFor[0x02])
                                if (searchIn[i + 0x03] == searchFor[0x03])
                                {
                                    return Convert.ToUInt32(i);
                                }
                }
            }
            catch (Exception e) { String errorMessage = e.Message; return uint.MaxValue; }
            return uint.MaxValue;
        }

        /// <summary>
        /// Eight-byte form of indexof_uint, with the same first-match and end-of-array rules.
        /// </summary>
        internal uint indexof_ulong(Byte[] searchIn, Byte[] searchFor)
        {
            int i = 0;
            try
            {
                for (i = 0; i < searchIn.Length; i++)
                {
                    System.Windows.Forms.Application.DoEvents();
                    if (searchIn[i] == searchFor[0])
                        if (searchIn[i + 0x01] == searchFor[0x01])
                            if (searchIn[i + 0x02] == searchFor[0x02])
                                if (searchIn[i + 0x03] == searchFor[0x03])
                                    if (searchIn[i + 0x04] == searchFor[0x04])
                                        if (searchIn[i + 0x05] == searchFor[0x05])
                                            if (searchIn[i + 0x06] == searchFor[0x06])
                                                if (searchIn[i + 0x07] == searchFor[0x07])
                                                {
                                                    return Convert.ToUInt32(i);
                                                }

                }
            }
            catch (Exception e) { String errorMessage = e.Message; return uint.MaxValue; }

            return uint.MaxValue;
        }
        #endregion

        #region read/write methods
        /// <summary>
        /// Overwrites MemStream at offset and then assigns it to the base; errors, including a null
        /// data array, are logged and swallowed.
        /// </summary>
        internal void UpdateData(Byte[] data, uint offset)
        {
            try
            {
                BinaryWriter bw = new BinaryWriter(MemStream);
                bw.BaseStream.Seek(offset, SeekOrigin.Begin);
                bw.Write(data, 0x00, data.Length);
                this.UpdateStream(true);
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); }
        }

        /// <summary>
        /// Returns length bytes from offset: a short read leaves the rest zero, an offset past the
        /// end gives all zeros, and a negative length returns null. Unlike ReadByte, it moves
        /// MemStream's position but leaves StreamPosition unchanged.
        /// </summary>
        internal Byte[] ReadData(uint offset, int length)
        {
            try
            {
                Byte[] p = new Byte[length];

                BinaryReader br = new BinaryReader(MemStream);
                br.BaseStream.Seek(offset, SeekOrigin.Begin);
                br.Read(p, 0, p.Length);

                return p;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return null; }
        }
        #endregion

        #region misc methods
        internal Boolean DoStreamsDiffer(MemoryStream NewStream)
        {
            try
            {
                Byte[] Test1 = NewStream.ToArray();
                Byte[] Test2 = MemStream.ToArray();
                Int32 LoopIndex = 0;

                // UBound is the last index, so the lengths are compared first and then every byte;
                // any exception, such as one from a null NewStream, counts as no difference, so
                // the DataStream setter keeps the old stream.
                if (Information.UBound(Test1, 1) != Information.UBound(Test2, 1))
                { return true; }

                for (LoopIndex = Information.LBound(Test2, 1); LoopIndex <= Information.UBound(Test2, 1); LoopIndex++)
                {
                    if (Test2[LoopIndex] != Test1[LoopIndex]) { return true; }
                }

                return false;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return false; }
        }

        public Boolean DoesSortControlHaveSortFlag(UInt32 FlagToCompare, UInt32 BitFlags)
        {
            try
            {
                // True only when every bit of FlagToCompare is set in BitFlags: 0x06 against 0x0E
                // gives true, while against 0x0A the AND gives 0x02 and the result is false; a
                // FlagToCompare of zero always matches.
                if ((FlagToCompare & BitFlags) == FlagToCompare)
                {
                    Console.WriteLine("Flag: 0x" + FlagToCompare.ToString("X8") + " is present in Bit Flag: 0x" + BitFlags.ToString("X8"));
                    return true;
                }

                return false;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return false; }
        }

        /// <summary>
        /// Same test for 64-bit flag sets.
        /// </summary>
        public Boolean DoesSortControlHaveSortFlag(ulong FlagToCompare, ulong BitFlags)
        {
            try
            {
                if ((FlagToCompare & BitFlags) == FlagToCompare)
                {
                    Console.WriteLine("Flag: 0x" + FlagToCompare.ToString("X16") + " is present in Bit Flag: 0x" + BitFlags.ToString("X16"));
                    return true;
                }

                return false;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return false; }
        }

        /// <summary>
        /// Writes the character count in seven-bit groups, lowest group first, then the characters
        /// in the writer's default UTF-8 encoding; a length of 200 gives the bytes 0x48 and 0x01,
        /// and an empty string gives a single 0x00.
        /// </summary>
        private static void Write7BitStr(Stream s, String value)
        {
            try
            {
                var writer = new System.IO.BinaryWriter(s);
                int v = value.Length;
                do
                {
                    writer.Write((Byte)(v & 0x7f));
                    v >>= 7;
                } while (v != 0);

                writer.Write(value.ToCharArray());
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return; }
        }

        /// <summary>
        /// true assigns MemStream to the base's stream. false replaces MemStream with a stream
        /// built from base.AsBytes, resets the cursor to zero and reads the TGI list again, so that
        /// the recorded offsets match the new bytes.
        /// </summary>
        private void UpdateStream(Boolean UpdateBase)
        {
            try
            {
                if (UpdateBase) { base.stream = this.MemStream; }
                else { this.MemStream = new MemoryStream(base.AsBytes); StreamPosition = 0; ReadTGIBlockList(); }
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); }
        }

        /// <summary>
        /// Puts a NUL before every character, so "ab" becomes "\0a\0b"; an empty or null value
        /// gives an empty string.
        /// </summary>
        private String CreateNullTerminatedString(String value)
        {
            try
            {
                var q = 0;
                String[] l = new String[value.Length];

                foreach (char s in value)
                {
                    l[q] = "\0" + s;
                    q++;
                }

                String x = "";
                for (q = 0; q < l.Length; q++)
                {
                    x += l[q];
                }

                return x;
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return ""; }
        }
        #endregion

        /// <summary>
        /// Reads from StreamPosition. The first DWORD only moves the cursor on; the second DWORD
        /// plus CustomDataTypes.QWORD is the offset of the entry count, and the entries follow one
        /// after another. If that second DWORD holds 0x30, the count is read at 0x30 + QWORD and
        /// the first entry directly after it. A failed read decodes to zero, so an unreadable count
        /// leaves the list empty.
        /// </summary>
        void ReadTGIBlockList()
        {
            _TGIBlockList = new List<S3PIWrapper.ResourceDataParser.TGIBlockListType>();
            int i = 0;

            Byte[] xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD, this.MemStream);
            xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD, this.MemStream);

            uint TGISize = CONVERT_DWORD_BYTEARRAY_TO_DWORD(xyz);
            TGISize += (uint)S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD;
            StreamPosition = (int)TGISize;
            
            xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD, this.MemStream);
            uint TGIListCount = CONVERT_DWORD_BYTEARRAY_TO_DWORD(xyz);

            S3PIWrapper.ResourceDataParser.TGIBlockListType TgiData = new S3PIWrapper.ResourceDataParser.TGIBlockListType();
            for (i = 0x00; i < (int)TGIListCount; i++)
            {
                TgiData = new S3PIWrapper.ResourceDataParser.TGIBlockListType();
                // Recorded before the reads, so it is the offset to which UpdateTGIBlockAtIndex
                // writes a replacement record.
                TgiData.TGIIndex = StreamPosition;

                xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD, this.MemStream);
                TgiData.TID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(xyz);

                xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD, this.MemStream);
                TgiData.GID = CONVERT_DWORD_BYTEARRAY_TO_DWORD(xyz);

                xyz = ReadByte(StreamPosition, S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD, this.MemStream);
                TgiData.I64 = CONVERT_QWORD_BYTEARRAY_TO_QWORD(xyz);

                _TGIBlockList.Add(TgiData);
            }
        }

        #region BYTE ARRAY UTLITY METHODS
        /// <summary>
        /// Accepts only arrays of exactly WORD length and parses the hex text from
        /// HexEncoding.ToString as one base-16 number; anything else is logged and gives 0.
        /// </summary>
        private UInt16 CONVERT_WORD_BYTEARRAY_TO_WORD(Byte[] WORD_ARRAY)
        {
            try
            {
                if (WORD_ARRAY == null) { throw new ArgumentNullException("WORD_ARRAY cannot be null."); }
                if (WORD_ARRAY.Length < S3PIWrapper.ResourceDataParser.CustomDataTypes.WORD) { throw new ArgumentLengthException("Length of WORD_ARRAY cannot be less than the size of a WORD."); }
                if (WORD_ARRAY.Length > S3PIWrapper.ResourceDataParser.CustomDataTypes.WORD) { throw new ArgumentLengthException("Length of WORD_ARRAY cannot exceed the size of a WORD."); }

                String w = "0x" + System.Utility.HexEncoding.ToString(WORD_ARRAY);
                return Convert.ToUInt16(w, 16);
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return 0x0000; }
        }

        /// <summary>
        /// Same rules for a DWORD; a failed ReadByte therefore yields 0 here, which
        /// ReadTGIBlockList relies on.
        /// </summary>
        private UInt32 CONVERT_DWORD_BYTEARRAY_TO_DWORD(Byte[] DWORD_ARRAY)
        {
            try
            {
                if (DWORD_ARRAY == null) { throw new ArgumentNullException("DWORD_ARRAY cannot be null."); }
                if (DWORD_ARRAY.Length < S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD) { throw new ArgumentLengthException("Length of DWORD_ARRAY cannot be less than the size of a DWORD."); }
                if (DWORD_ARRAY.Length > S3PIWrapper.ResourceDataParser.CustomDataTypes.DWORD) { throw new ArgumentLengthException("Length of DWORD_ARRAY cannot exceed the size of a DWORD."); }

                String w = "0x" + System.Utility.HexEncoding.ToString(DWORD_ARRAY);
                return Convert.ToUInt32(w, 16);
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return 0x00000000; }
        }

        /// <summary>
        /// Same rules for a QWORD, with 0 on failure.
        /// </summary>
        private UInt64 CONVERT_QWORD_BYTEARRAY_TO_QWORD(Byte[] QWORD_ARRAY)
        {
            try
            {
                if (QWORD_ARRAY == null) { throw new ArgumentNullException("DWORD_ARRAY cannot be null."); }
                if (QWORD_ARRAY.Length < S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD) { throw new ArgumentLengthException("Length of QWORD_ARRAY cannot be less than the size of a QWORD."); }
                if (QWORD_ARRAY.Length > S3PIWrapper.ResourceDataParser.CustomDataTypes.QWORD) { throw new ArgumentLengthException("Length of QWORD_ARRAY cannot exceed the size of a QWORD."); }

                String w = "0x" + System.Utility.HexEncoding.ToString(QWORD_ARRAY);
                return Convert.ToUInt64(w, 16);
            }
            catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); return 0x0000000000000000; }
        }
        #endregion
    }
}
