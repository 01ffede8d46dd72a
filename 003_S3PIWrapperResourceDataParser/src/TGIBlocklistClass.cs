/*
 * Owns the TGI entry list that ResourceDataParser fills, and subclasses reach it only through the
 * protected members.
 */
using System.Collections.Generic;

namespace S3PIWrapper.ResourceDataParser
{
    public class TGIBlocklistClass
    {
        private List<TGIBlockListType> ___TGIBlockList;

        public TGIBlocklistClass()
        {
            ___TGIBlockList = new List<TGIBlockListType>();
        }

        /// <summary>
        /// Only presets the list's capacity, so the list still starts empty.
        /// </summary>
        public TGIBlocklistClass(int TGIBlocks)
        {
            ___TGIBlockList = new List<TGIBlockListType>(TGIBlocks);
        }

        protected List<TGIBlockListType> __TGIBlockList
        {
            get
            {
                return ___TGIBlockList;
            }
        }

        /// <summary>
        /// Swaps in a new list object, so references taken earlier through __TGIBlockList keep the
        /// old entries.
        /// </summary>
        protected void __CreateNewTGIBlockList()
        {
            ___TGIBlockList = new List<TGIBlockListType>();
        }

        protected int __TGIBlockCount()
        {
            return ___TGIBlockList.Count;
        }
    }
}
