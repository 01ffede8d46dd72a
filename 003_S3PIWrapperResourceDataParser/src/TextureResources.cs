/*
 * Finds texture references inside a model stream by scanning its bytes for a 4-byte type value and
 * reading the 16-byte instance, type and group record around each hit. It then loads the matching
 * resource from a package through the shared data cache. All scanning and lookups run in the
 * constructor, so TextureResourceData is complete once construction returns.
 * UpdateTextureEntryInstance overwrites the instance at one of the recorded offsets in the same
 * stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Collections;
using System.Text;
using System.Windows.Forms;

namespace S3PIWrapper.ResourceDataParser
{
    /// <summary>
    /// Holds one found record: where it sits in the model stream, its instance, type and group, and
    /// the resource bytes loaded for it. It starts zeroed with an empty stream.
    /// </summary>
    public class TextureResourceType
    {
        /// <summary>
        /// Stream offset where this record's 8-byte instance begins, as computed by the scan.
        /// </summary>
        public uint Offset;
        public ulong I64;
        public uint TID;
        public uint GID;
        public MemoryStream TextureStream;
        public TextureResourceType()
        {
            Offset = 0x00;
            I64 = 0x00;
            TID = 0x00;
            GID = 0x00;
            TextureStream = new System.IO.MemoryStream();
        }
    }
    public class MODL_TextureFinder
    {
        private String _PackageFileToSearch;
        /// <summary>
        /// Default type value searched for; a non-zero ResType replaces it.
        /// </summary>
        private uint DDS_TYPE = 0x00B2D882;
        private MemoryStream _DataStream;

        private List<TextureResourceType> __TextureResource = new List<TextureResourceType>();

        public MODL_TextureFinder(MemoryStream s, uint? ResType, string PackageFileToSearch)
        {
            if (s == null)
            {
                throw new NullReferenceException("The Data Stream cannot be null.");
            }

            _DataStream = s;
            if (ResType != null)
            {
                // Null and zero both keep the default.
                if (ResType != 0x00 && ResType != null)
                {
                    DDS_TYPE = (uint)ResType;

                }
            }

            // A null or empty package name leaves _PackageFileToSearch null.
            if (PackageFileToSearch != "" && PackageFileToSearch != null)
            {
                _PackageFileToSearch = PackageFileToSearch;
            }

            ParseMODL();

        }

        public MemoryStream DataStream
        {
            get { return _DataStream; }
        }

        public List<TextureResourceType> TextureResourceData
        {
            get { return __TextureResource; }
        }
        
       
        /// <summary>
        /// Returns the offset eight bytes before each match, because a record stores the 8-byte
        /// instance ahead of the 4-byte type. The last start checked is Length - 4, so the four
        /// compares stay inside the array. Overlapping hits are all recorded. With no match the
        /// method returns null rather than an empty list.
        /// </summary>
        internal List<uint> indexof_uint_multi(byte[] searchIn, byte[] searchFor)
        {
            List<uint> offsets = new List<uint>();
            int i = 0;
            try
            {

                for (i = 0; i < searchIn.Length - 3; i++)
                {
                    // Processes pending window messages on every byte so the UI keeps responding
                    // during a long scan.
                    Application.DoEvents();
                    if ((searchIn[i] == searchFor[0]))
                    {
                        if ((searchIn[i + 1] == searchFor[1]))
                        {
                            if ((searchIn[i + 2] == searchFor[2]))
                            {
                                if ((searchIn[i + 3] == searchFor[3]))
                                {
                                    offsets.Add((uint)(i - 8));
                                }
                            }
                        }
                    }
                }
                if (offsets.Count > 0)
                {
                    return offsets;
                }
                else { return null; }
            }
            catch (Exception E)
            {
                MessageBox.Show(E.Message + "\n\n" + E.StackTrace);
                return null;

            }
        }
        private void ParseMODL()
        {
            try
            {
                uint curPosition = 0x00;
                BinaryReader BR = new BinaryReader(_DataStream);
                BR.BaseStream.Seek((long)curPosition, SeekOrigin.Begin);

                List<uint> surfaceOffsets = new List<uint>();

                // The pattern uses BitConverter's machine byte order; a hit at index 40 records
                // offset 32.
                surfaceOffsets = indexof_uint_multi(_DataStream.ToArray(), BitConverter.GetBytes(DDS_TYPE));

                // If the scan found nothing, surfaceOffsets is null and this throws into the
                // catch, leaving TextureResourceData empty. A failure partway through keeps the
                // entries already added.
                for (int i = 0; i < surfaceOffsets.Count; i++)
                {
                    TextureResourceType _tex_crypto = new TextureResourceType();
                    _tex_crypto.Offset = surfaceOffsets[i];
                    BR.BaseStream.Seek((long)_tex_crypto.Offset, SeekOrigin.Begin);

                    // BinaryReader reads little-endian: the 8-byte instance, then the type, then
                    // the group, so the type read here is the one the scan matched at offset + 8.
                    _tex_crypto.I64 = BR.ReadUInt64();
                    _tex_crypto.TID = BR.ReadUInt32();
                    _tex_crypto.GID = BR.ReadUInt32();
                    _tex_crypto.TextureStream = FindTextureFromCache(_tex_crypto.I64, _tex_crypto.TID, _tex_crypto.GID, _PackageFileToSearch);
                    __TextureResource.Add(_tex_crypto);

                }
            }
            catch (Exception E)
            {
                System.Console.WriteLine(E.Message + "\n\n" + E.StackTrace);
            }
        }

        

        private MemoryStream FindTextureFromCache(ulong Instance, uint Type, uint Group, string _PackageFile)
        {
            try
            {
                int StartColindex = 0;
                int LastColindex = 0;

                int i = 0;
                ArrayList _CacheFiles = new ArrayList();

                // Builds lower-case full paths in the same index order as DataCache, so a position
                // in _CacheFiles is also a cache entry index.
                for (i = 0; i < CacheSystem.DataCache.Count; i++)
                {

                    _CacheFiles.Add(CacheSystem.DataCache[i].Cached_FilePath.ToLower() + @"\" + CacheSystem.DataCache[i].Cached_FileName.ToLower());

                }


                string _Compare = Public_Shared_Data.GamePath + @"\GameData\Shared\Packages\" + _PackageFile;
                // If the package is not in the cache, both indices are -1, the lookup of entry -1
                // fails, and the method returns null.
                StartColindex = _CacheFiles.IndexOf(_Compare.ToLower());

                LastColindex = _CacheFiles.LastIndexOf(_Compare.ToLower());


                // Scans every entry from the first to the last path matching the package,
                // case-insensitively because both sides are lower-cased. It returns the first
                // entry whose type, group and instance match and whose other two checked fields
                // hold 0xFFFF and 1.
                for (i = StartColindex; i <= LastColindex; i++)
                {
                    if ((CacheSystem.DataCache[i].Cached_ResourceType == Type) &&
                        (CacheSystem.DataCache[i].Cached_ResourceGroup == Group) &&
                        (CacheSystem.DataCache[i].Cached_ResourceInstance == Instance) &&
                        (CacheSystem.DataCache[i].Cached_ResourceCompressed == 0xFFFF) &&
                        (CacheSystem.DataCache[i].Cached_ResourceUnknown2 == 0x01))
                    {
                        Public_Shared_Data.ResourceEntryType _Resource = new Public_Shared_Data.ResourceEntryType();
                        _Resource.ResourceIndex = CacheSystem.DataCache[i].Cached_ResourceIndex;
                        S3PIWrapper.Resource.Searcher fs = new S3PIWrapper.Resource.Searcher(@_Compare);
                        fs.GetResource(ref _Resource);
                        Stream BR_Stream = _Resource.DataStream;
                        BinaryReader BR = new BinaryReader(BR_Stream);
                        Byte[] ResourceDataPacked;
                        ResourceDataPacked = BR.ReadBytes((int)BR.BaseStream.Length);
                        // The returned stream wraps its own byte array, so it stays usable after
                        // the reader and searcher below are closed.
                        MemoryStream _TEMP = new MemoryStream(ResourceDataPacked, 0x00, ResourceDataPacked.Length);
                        BR.Close();
                        fs.Dispose();
                        return _TEMP;
                    }
                }
                return null;
            }
            catch (Exception E)
            {
                System.Console.WriteLine(E.Message + "\n\n" + E.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Writes the new instance as 8 bytes in machine byte order at offset, so passing an
        /// entry's Offset replaces its instance. Only the stream changes; the matching
        /// TextureResourceType keeps its old I64.
        /// </summary>
        public void UpdateTextureEntryInstance(uint offset, ulong Instance)
        {
            BinaryWriter BW;
            BW = new BinaryWriter(_DataStream);
            BW.BaseStream.Seek((long)offset, System.IO.SeekOrigin.Begin);
            BW.Write(BitConverter.GetBytes((ulong)Instance));
            BW.Flush();

        }
    }

}
