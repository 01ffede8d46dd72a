/*
 * Pairs a 32-bit component hash with its name for sorting: CompareTo and kComponentHashComparer
 * order entries by hash, and kComponentHashNameComparer orders them by name.
 */
using System;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class kComponentHashType : IComparable
    {
        public UInt32 kComponentHash;
        public String kComponentHashName;

        public kComponentHashType()
        {
            kComponentHash = 0x00000000;
            kComponentHashName = "";

            UInt32 A1 = kComponentHash;
            String A2 = kComponentHashName;

            if (A2 != null) { Boolean p = A2 == ""; }
        }

        /// <summary>
        /// Casts obj directly, so an object of another type throws InvalidCastException and a null
        /// argument throws NullReferenceException.
        /// </summary>
        public int CompareTo(object obj)
        {
            kComponentHashType f = (kComponentHashType)obj;
            return this.kComponentHash.CompareTo(f.kComponentHash);
        }

        public static Comparison<kComponentHashType> kComponentHashComparer = delegate(kComponentHashType p1, kComponentHashType p2) { return p1.kComponentHash.CompareTo(p2.kComponentHash); };
        /// <summary>
        /// Uses String.CompareTo, which compares by culture; a null name on the left side throws.
        /// </summary>
        public static Comparison<kComponentHashType> kComponentHashNameComparer = delegate(kComponentHashType p1, kComponentHashType p2) { return p1.kComponentHashName.CompareTo(p2.kComponentHashName); };
    }
}
