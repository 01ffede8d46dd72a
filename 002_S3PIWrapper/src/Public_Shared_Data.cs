/*
 * Provides the public record type for one resource entry, hex formatters for its key fields,
 * string hash helpers, and a call that fills a record from the shared resource list and returns
 * its data stream. GetResourceStream reads the entry at ResourceIndex from
 * Internal_Shared_Data.resourceList, so a package must be loaded first, and the record is passed
 * by ref and updated in place.
 */
using System;
using System.IO;

using s3pi.Interfaces;

namespace S3PIWrapper
{
    public class Public_Shared_Data
    {
        #region Public Shared Data
        public static String GamePath;
        #region Custom Structures
        /// <summary>
        /// A value type: methods here take it by ref so their updates reach the caller's copy, and
        /// a copy passed by value gets none of them.
        /// </summary>
        public struct ResourceEntryType
        {
            public String FullFilePackageName;
            public String FileName;
            public int OtherIndex;
            public int ResourceIndex;
            public UInt32 ResourceType;
            public UInt32 ResourceGroup;
            public UInt64 ResourceInstance;
            public UInt16 ResourceCompressed;
            public UInt16 ResourceUnknown2;
            public String ResourceName;
            public UInt32 Chunkoffset;
            public UInt32 Filesize;
            public UInt32 Memsize;
            private MemoryStream m_DataStream;



            /// <summary>
            /// 0xFFFF alone means compressed; 0x0000 and every other value give false.
            /// </summary>
            public Boolean IsCompressed()
            {
                switch (ResourceCompressed)
                {
                    case (UInt16)0x0000:
                        return false;
                    case (UInt16)0xffff:
                        return true;
                    default:
                        return false;
                }
            }

            public MemoryStream DataStream
            {
                // When nothing is stored, each get returns a new empty stream that is not kept, so
                // data written to it is not seen by the next get.
                get
                {
                    if (m_DataStream == null)
                    {
                        return new MemoryStream();
                    }
                    else
                    {
                        return m_DataStream;
                    }
                }
                set
                {
                    m_DataStream = value;
                }
            }

            /// <summary>
            /// Resets the key fields, the name and the stream of each element; FullFilePackageName,
            /// FileName, OtherIndex, Chunkoffset, Filesize and Memsize keep their values, and an
            /// empty array is left as it is.
            /// </summary>
            public static void InitilizeArray(ref ResourceEntryType[] LocalEntryType)
            {
                int ArrayIndex = 0;
                for (ArrayIndex = 0; ArrayIndex < LocalEntryType.Length; ArrayIndex++)
                {
                    LocalEntryType[ArrayIndex].ResourceIndex = 0;
                    LocalEntryType[ArrayIndex].ResourceType = 0;
                    LocalEntryType[ArrayIndex].ResourceGroup = 0;
                    LocalEntryType[ArrayIndex].ResourceInstance = 0;
                    LocalEntryType[ArrayIndex].ResourceCompressed = 0;
                    LocalEntryType[ArrayIndex].ResourceUnknown2 = 0;
                    LocalEntryType[ArrayIndex].ResourceName = "";
                    LocalEntryType[ArrayIndex].DataStream = new MemoryStream();
                }
            }
        }
        #endregion

        #region Numeric format functions
        public class NumericFormatFunctions
        {
            /// <summary>
            /// Uppercase hex, zero-padded to the field's width: 255 becomes "0x000000FF".
            /// </summary>
            public static String ResourceType_Int_To_Hex(UInt32 value)
            {
                return "0x" + value.ToString("X8");
            }

            public static String ResourceGroup_Int_To_Hex(UInt32 value)
            {
                return "0x" + value.ToString("X8");
            }

            public static String ResourceInstance_Int_To_Hex(UInt64 value)
            {
                return "0x" + value.ToString("X16");
            }

            public static String ResourceCompressed_Int_To_Hex(UInt16 value)
            {
                return "0x" + value.ToString("X4");
            }

            public static String ResourceUnknown2_Int_To_Hex(UInt16 value)
            {
                return "0x" + value.ToString("X4");
            }
        }
        #endregion

        #region Public Data
        public class PublicFunctions
        {
            /// <summary>
            /// Local time as 14 digits on a 24-hour clock, year first, so stamps from one time zone
            /// sort as strings in time order.
            /// </summary>
            public static String GenerateTimeStamp()
            {
                DateTime dt = System.DateTime.Now;

                String timestamp;

                timestamp = dt.ToString("yyyyMMddHHmmss");

                return timestamp;
            }

            /// <summary>
            /// Lowercases the input, then for each char multiplies by the fixed multiplier before
            /// XORing in the char's UTF-16 code, wrapping modulo 2^64 in the default unchecked
            /// context. It gives the same result as Hash64Bit; an empty string returns the start
            /// value and null throws NullReferenceException from ToLower.
            /// </summary>
            public static UInt64 Convert_String_To_Instance(String input)
            {
                String text = input.ToLower();

                UInt64 hash = 14695981039346656037;

                for (int i = 0; i < text.Length; ++i)
                {
                    hash *= (UInt64)1099511628211;
                    hash ^= (UInt64)text[i];
                }

                return hash;
            }

            /// <summary>
            /// The 32-bit form of the same loop, wrapping modulo 2^32; ToLower uses the current
            /// culture, so a name containing 'I' can hash differently under another culture.
            /// </summary>
            public static UInt32 Hash32Bit(String input)
            {
                String text = input.ToLower();

                UInt32 hash = 2166136261;

                for (int i = 0; i < text.Length; ++i)
                {
                    hash *= (UInt32)16777619;
                    hash ^= (UInt32)text[i];
                }

                return hash;
            }

            public static UInt64 Hash64Bit(String input)
            {
                String text = input.ToLower();

                UInt64 hash = 14695981039346656037;

                for (int i = 0; i < text.Length; ++i)
                {
                    hash *= (UInt64)1099511628211;
                    hash ^= (UInt64)text[i];
                }

                return hash;
            }

            /// <summary>
            /// This swaps the high and low 16-bit halves. Example: 0x12345678 becomes 0x56781234.
            /// </summary>
            public static UInt32 Hash32BitTranspose(UInt32 hash)
            {
                String hashValue = hash.ToString("X8");

                String HighHalf = "";
                String LowHalf = "";

                int i = 0;

                for (i = 0; i < 4; i++)
                {
                    HighHalf += hashValue[i].ToString();
                }
                for (i = 4; i < 8; i++)
                {
                    LowHalf += hashValue[i].ToString();
                }

                String newhashstr = LowHalf + HighHalf;

                UInt32 newhashint = Convert.ToUInt32("0x" + newhashstr, 16);

                return newhashint;
            }

            /// <summary>
            /// Swaps the high and low 32-bit halves by rebuilding the 16-digit hex string:
            /// 0x0000000100000002 becomes 0x0000000200000001.
            /// </summary>
            public static UInt64 Hash64BitTranspose(UInt64 hash)
            {
                String hashValue = hash.ToString("X16");

                String HighHalf = "";
                String LowHalf = "";

                int i = 0;

                for (i = 0; i < 8; i++)
                {
                    HighHalf += hashValue[i].ToString();
                }
                for (i = 8; i < 16; i++)
                {
                    LowHalf += hashValue[i].ToString();
                }

                String newhashstr = LowHalf + HighHalf;

                UInt64 newhashint = Convert.ToUInt64("0x" + newhashstr, 16);

                return newhashint;
            }
            /// <summary>
            /// Copies type, group, instance, compressed and Unknown2 of the entry at ResourceIndex
            /// into the struct, then extracts it with AlwaysDefault true, which also fills offset
            /// and sizes. A package must be open and its list loaded, or the indexing throws; a
            /// wrapper failure returns null.
            /// </summary>
            public static System.IO.Stream GetResourceStream(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
            {
                ResourceEntryIndex.ResourceType = S3PIWrapper.Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].ResourceType;
                ResourceEntryIndex.ResourceGroup = S3PIWrapper.Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].ResourceGroup;
                ResourceEntryIndex.ResourceInstance = S3PIWrapper.Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Instance;
                ResourceEntryIndex.ResourceCompressed = S3PIWrapper.Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Compressed;
                ResourceEntryIndex.ResourceUnknown2 = S3PIWrapper.Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Unknown2;

                System.IO.Stream out_stream = S3PIWrapper.Internal_Shared_Data.ExtractResource(ref ResourceEntryIndex, true);

                return out_stream;
            }
        }
        #endregion
        #endregion
    }
}
