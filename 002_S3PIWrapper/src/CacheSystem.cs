/*
 * Static caches of package resource records and object catalog records, shared by every caller in
 * the process, together with the value types stored in them. DataCache and ObjectDataCache hold
 * the records, and two string-keyed dictionaries sit beside them, one mapping to bool and one to
 * int. Both record structs implement IComparable, so List.Sort orders resource records by full
 * file path and object records by catalog name.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace S3PIWrapper
{
    public class CacheSystem
    {
        #region Cached Data
        /// <summary>
        /// Being static fields, these collections are one per process; List and Dictionary do no
        /// locking, so callers on several threads must synchronise themselves.
        /// </summary>
        public static List<_CacheType> DataCache = new List<_CacheType>();
        public static Dictionary<string, bool> DataCacheLookup = new Dictionary<string, bool>();
        public static List<_ObjectCacheType> ObjectDataCache = new List<_ObjectCacheType>();
        public static Dictionary<string, int> ObjectDataCacheLookup = new Dictionary<string, int>();

        public struct _ObjectCacheType : IComparable
        {
            public string Cached_FullFilePath;
            public string Cached_FilePath;
            public string Cached_FileName;
            public CatalogData Cached_ObjectData;
            public string ResName;
            public string ResourceHash;
            public string ResourceHashText;

            /// <summary>
            /// Compares catalog names with string.CompareTo, which is culture-sensitive; a null
            /// Cached_CatalogName on this record throws NullReferenceException, and an object of
            /// another type throws InvalidCastException.
            /// </summary>
            public int CompareTo(object obj)
            {
                _ObjectCacheType other = (_ObjectCacheType)obj;
                return Cached_ObjectData.Cached_CatalogName.CompareTo(other.Cached_ObjectData.Cached_CatalogName);
            }
        }

        public struct _CacheType : IComparable
        {
            public string Cached_Package_FileSize;
            public string Cached_FullFilePath;
            public string Cached_FilePath;
            public string Cached_FileName;
            public int Cached_ResourceIndex;
            public UInt32 Cached_ResourceType;
            public UInt32 Cached_ResourceGroup;
            public UInt64 Cached_ResourceInstance;
            public UInt16 Cached_ResourceCompressed;
            public UInt16 Cached_ResourceUnknown2;
            public string Cached_ResourceName;
            public UInt32 Cached_Chunkoffset;
            public string Cached_Filesize;
            public string Cached_Memsize;
            /// <summary>
            /// Stream is a class, so copying this struct, as List&lt;T&gt; does when it hands out
            /// an element, shares the same stream between the copies.
            /// </summary>
            public Stream Cached_Stream;

            public Boolean Cached_IsCompressed()
            {
                // Only 0xFFFF reports compressed; 0x0000 and any other value fall through to
                // false.
                switch (Cached_ResourceCompressed)
                {
                    case 0x0000:
                        return false;
                    case 0xffff:
                        return true;
                    default:
                        return false;
                }
            }

            public int CompareTo(object obj)
            {
                _CacheType other = (_CacheType)obj;
                return Cached_FullFilePath.CompareTo(other.Cached_FullFilePath);
            }
        }

        public struct CatalogData
        {
            public string Cached_CatalogName;
            public string Cached_CatalogName_Permanent;
            public string Cached_CatalogDescription;
            public float Cached_CatalogPrice;
            public Stream Cached_CatalogThumbnailStream;
            public string Cached_CatalogThumbnailKey;
            public string Cached_CatalogCategorySubFlags;
            public string CatalogFunctionCategoryFlags;
            public int Cached_ThumbnailIndex;
            public int Cached_ResourceIndex;
            public UInt32 Cached_ResType;
            public UInt32 Cached_Group;
            public UInt64 Cached_Instance;
            public UInt16 Cached_Compressed;
            public UInt16 Cached_Unknown2;
            public Stream Cached_ResStream;
        }
        #endregion
    }
}
