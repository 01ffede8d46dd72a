/*
 * Wraps a StblResource as a string table keyed by 64-bit IDs. Add, lookup, remove and clear are
 * forwarded to it, and its current bytes are exported through DataStream. Both constructors leave
 * a usable resource, because a stream that fails to parse is replaced by an empty table.
 */
using System.Collections.Generic;

using StblResource;
using System.IO;

namespace S3PIWrapper.ResourceDataParser.Parser
{
    public class STBLReaderWriter
    {
        private StblResource.StblResource m_STBLResource;
        private IDictionary<ulong, string> m_Map;

        public STBLReaderWriter()
        {
            // The first instance gets no input stream. The second is built from that instance's
            // Stream and replaces it.
            m_STBLResource = new StblResource.StblResource(0, null);
            m_STBLResource = new StblResource.StblResource(0, m_STBLResource.Stream);
            m_Map = (IDictionary<ulong, string>)m_STBLResource;
        }

        public STBLReaderWriter(Stream DataStream)
        {
            try
            {
                m_STBLResource = new StblResource.StblResource(0, DataStream);
                m_Map = (IDictionary<ulong, string>)m_STBLResource;
            }
            catch
            {
                // Any exception from parsing the stream or from the cast is swallowed, and the
                // table starts empty as in the default constructor. Callers therefore can't tell a
                // bad stream from an empty one.
                m_STBLResource = new StblResource.StblResource(0, null);
                m_STBLResource = new StblResource.StblResource(0, m_STBLResource.Stream);
                m_Map = (IDictionary<ulong, string>)m_STBLResource;
            }
        }

        public MemoryStream DataStream
        {
            get
            {
                // Each get wraps the resource's AsBytes as it is at that moment in a new stream
                // positioned at 0.
                return new MemoryStream(m_STBLResource.AsBytes);
            }
        }

        public void AddEntry(ulong key, string value)
        {
            m_STBLResource.Add(key, value);
        }

        public bool ContainsKey(ulong key)
        {
            return m_STBLResource.ContainsKey(key);
        }

        /// <summary>
        /// Returns true only when the key exists and its text equals value exactly. String == is
        /// ordinal and case-sensitive, so "Hi" does not match "hi".
        /// </summary>
        public bool ContainsValue(ulong key, string value)
        {
            if (m_STBLResource.ContainsKey(key))
            {
                if (m_STBLResource[key] == value)
                {
                    return true;
                }
                else
                    return false;
            }
            else
                return false;
        }

        public ICollection<ulong> Keys
        {
            get
            {
                return m_STBLResource.Keys;
            }
        }

        public bool RemoveEntry(ulong key)
        {
            return m_STBLResource.Remove(key);
        }

        public string this[ulong key]
        {
            get
            {
                return m_STBLResource[key];
            }
            set
            {
                m_STBLResource[key] = value;
            }
        }

        public void Clear()
        {
            m_STBLResource.Clear();
        }
     }
}
