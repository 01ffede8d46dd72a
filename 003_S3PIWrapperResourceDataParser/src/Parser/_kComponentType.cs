/*
 * Maps a component hash to its name by scanning the table shared from
 * OBJKParser.kComponentHashTable; the index and hash fields start at zero and are set by callers.
 */
using System;
using System.Collections.Generic;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class _kComponentType
    {
        private IList<kComponentHashType> HashNames = OBJKParser.kComponentHashTable;
        public int kComponentHashIndex;
        public UInt32 kComponentHash;

        public _kComponentType()
        {
            kComponentHashIndex = 0;
            kComponentHash = 0x00000000;

            Int32 A1 = kComponentHashIndex;
            UInt32 A2 = kComponentHash;
        }

        /// <summary>
        /// Takes the first entry whose hash matches; with no match it gives "Unknown
        /// kComponentType", but an empty table yields an empty string.
        /// </summary>
        public String kComponentName
        {
            get
            {
                int q = 0;
                String r = "";

                for (q = 0; q < HashNames.Count; q++)
                {
                    if (kComponentHash == HashNames[q].kComponentHash)
                    { r = HashNames[q].kComponentHashName; break; }
                    else { r = "Unknown kComponentType"; }
                }

                return r;
            }
        }
    }
}
