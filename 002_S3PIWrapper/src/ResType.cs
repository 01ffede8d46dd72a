/*
 * Holds a static, process-wide registry of resource type names and their uint values. AddResType
 * appends pairs to ResourceNameCollection, and _ResType compares entries by ResName, so List.Sort
 * orders them by name.
 */
using System;
using System.Collections.Generic;

namespace S3PIWrapper
{
    public class ResType
    {
        public struct _ResType : IComparable
        {
            public string ResName;
            public uint ResValue;

            public int CompareTo(object obj)
            {
                _ResType rt = (_ResType)obj; return this.ResName.CompareTo(rt.ResName);
            }
        }

        public static List<_ResType> ResourceNameCollection = new List<_ResType>();
        public static Dictionary<uint, string> ResourceNameCollectionLookup = new Dictionary<uint, string>();

        /// <summary>
        /// Appends only, so a duplicate name or value becomes a second entry.
        /// </summary>
        public static void AddResType(string ResName, uint ResValue)
        {
            _ResType rt;
            rt.ResName = ResName;
            rt.ResValue = ResValue;

            ResourceNameCollection.Add(rt);
        }
 
    }
}
