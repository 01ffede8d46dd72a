// STAND-IN: a small working replacement for the outside package library (s3pi), written from the
// callers in this repository only. It reads and writes DBPF 2.0 package files:
//   header (96 bytes): "DBPF", major 2 at 0x04, minor 0 at 0x08, index entry count at 0x24,
//   index size at 0x2C, index position at 0x40; payloads as stored (never compressed or
//   decompressed); index: u32 index type (0), then per entry u32 type, u32 group, u32 instance
//   high, u32 instance low, u32 offset, u32 size | 0x80000000, u32 memory size, u16 compressed,
//   u16 unknown2. Little-endian.
// EP flags: the DBPF index has no room for them, so this stand-in keeps them in a block written
// right after the index: "EPFL", u32 count, then one byte per index entry in index order. A file
// without that block reads every entry's flags as 0.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace s3pi.Interfaces
{
    /// <summary>Expansion pack flags: one name per value, EP0 (the base game) is 0.</summary>
    public enum EPFlags : byte
    {
        EP0 = 0x00,
        EP1 = 0x01,
        EP2 = 0x02,
        EP3 = 0x04,
        EP4 = 0x08,
        EP5 = 0x10,
        EP6 = 0x20,
        EP7 = 0x40,
        EP8 = 0x80
    }

    /// <summary>A value with the type it is compared as (Find matches type and value).</summary>
    public class TypedValue
    {
        public TypedValue(Type type, object value) { Type = type; Value = value; }
        public Type Type { get; private set; }
        public object Value { get; private set; }
    }

    public interface IResourceKey
    {
        uint ResourceType { get; }
        uint ResourceGroup { get; }
        ulong Instance { get; }
    }

    public interface IResourceIndexEntry : IResourceKey
    {
        uint Chunkoffset { get; }
        uint Filesize { get; }
        uint Memsize { get; }
        ushort Compressed { get; set; }
        ushort Unknown2 { get; set; }
        EPFlags EpFlags { get; set; }
        Stream Stream { get; }
    }

    public interface IResource
    {
        Stream Stream { get; }
    }

    public interface IPackage
    {
        IList<IResourceIndexEntry> GetResourceList { get; }
        IResourceIndexEntry Find(string[] fieldNames, TypedValue[] values);
        IList<IResourceIndexEntry> FindAll(string[] fieldNames, TypedValue[] values);
        IResourceIndexEntry AddResource(IResourceKey rk, Stream stream, bool rejectDups);
        void ReplaceResource(IResourceIndexEntry rie, IResource res);
        void DeleteResource(IResourceIndexEntry rie);
        void SavePackage();
        void SaveAs(string path);
    }

    public abstract class AResourceKey : IResourceKey
    {
        public virtual uint ResourceType { get; protected set; }
        public virtual uint ResourceGroup { get; protected set; }
        public virtual ulong Instance { get; set; }
    }

    public abstract class AResourceIndexEntry : AResourceKey, IResourceIndexEntry
    {
        public abstract uint Chunkoffset { get; }
        public abstract uint Filesize { get; }
        public abstract uint Memsize { get; }
        public abstract ushort Compressed { get; set; }
        public abstract ushort Unknown2 { get; set; }
        public abstract EPFlags EpFlags { get; set; }
        public abstract Stream Stream { get; }
    }

    /// <summary>
    /// A resource: subclasses parse the given stream and write their current content back in
    /// UnParse. Stream and AsBytes give the current serialised form; assigning the protected
    /// stream replaces it until the next edit.
    /// </summary>
    public abstract class AResource : IResource
    {
        protected Stream stream;
        protected bool dirty;

        protected AResource(int APIversion, Stream s) { stream = s; }

        protected abstract Stream UnParse();

        protected void OnResourceChanged(object sender, EventArgs e) { dirty = true; }

        public virtual Stream Stream
        {
            get
            {
                if (stream == null || dirty) { stream = UnParse(); dirty = false; }
                stream.Position = 0;
                return stream;
            }
        }

        public virtual byte[] AsBytes
        {
            get
            {
                Stream s = Stream;
                byte[] bytes = new byte[s.Length];
                s.Position = 0;
                s.Read(bytes, 0, bytes.Length);
                s.Position = 0;
                return bytes;
            }
        }

        /// <summary>Reads a whole stream from its start (null gives no bytes).</summary>
        protected internal static byte[] ReadAll(Stream s)
        {
            if (s == null) return new byte[0];
            MemoryStream ms = new MemoryStream();
            s.Position = 0;
            s.CopyTo(ms);
            s.Position = 0;
            return ms.ToArray();
        }

        /// <summary>A type/group/instance key; changing the instance tells the owner.</summary>
        public class TGIBlock : AResourceKey
        {
            private readonly EventHandler handler;
            private ulong instance;

            public TGIBlock(int APIversion, EventHandler handler, uint resourceType, uint resourceGroup, ulong instance)
            {
                this.handler = handler;
                ResourceType = resourceType;
                ResourceGroup = resourceGroup;
                this.instance = instance;
            }

            public override ulong Instance
            {
                get { return instance; }
                set { instance = value; if (handler != null) handler(this, EventArgs.Empty); }
            }
        }
    }
}

namespace s3pi.Package
{
    using s3pi.Interfaces;

    /// <summary>Opens, creates and closes DBPF 2.0 packages.</summary>
    public class Package : IPackage
    {
        private const int HeaderSize = 96;
        private readonly List<Entry> entries = new List<Entry>();
        private readonly string path;
        private readonly bool readwrite;

        private Package(string path, bool readwrite) { this.path = path; this.readwrite = readwrite; }

        public static IPackage OpenPackage(int APIversion, string path) { return OpenPackage(APIversion, path, false); }

        /// <summary>Reads the whole file into memory; the file is not held open.</summary>
        public static IPackage OpenPackage(int APIversion, string path, bool readwrite)
        {
            byte[] file = File.ReadAllBytes(path);
            Package pkg = new Package(path, readwrite);
            using (BinaryReader r = new BinaryReader(new MemoryStream(file)))
            {
                if (file.Length < HeaderSize || Encoding.ASCII.GetString(file, 0, 4) != "DBPF" || BitConverter.ToUInt32(file, 4) != 2)
                    throw new InvalidDataException("Not a DBPF 2.0 package: " + path);
                int count = BitConverter.ToInt32(file, 0x24);
                int indexSize = BitConverter.ToInt32(file, 0x2C);
                long indexPos = BitConverter.ToUInt32(file, 0x40);
                r.BaseStream.Position = indexPos;
                if (count > 0) r.ReadUInt32(); // index type
                for (int i = 0; i < count; i++)
                {
                    Entry e = new Entry(r.ReadUInt32(), r.ReadUInt32(), ((ulong)r.ReadUInt32() << 32) | r.ReadUInt32());
                    e.offset = r.ReadUInt32();
                    uint size = r.ReadUInt32() & 0x7FFFFFFF;
                    e.memsize = r.ReadUInt32();
                    e.Compressed = r.ReadUInt16();
                    e.Unknown2 = r.ReadUInt16();
                    e.data = new byte[size];
                    Array.Copy(file, e.offset, e.data, 0, size);
                    pkg.entries.Add(e);
                }
                long flagsPos = indexPos + indexSize;
                if (count > 0 && flagsPos + 8 <= file.Length && Encoding.ASCII.GetString(file, (int)flagsPos, 4) == "EPFL"
                    && BitConverter.ToInt32(file, (int)flagsPos + 4) == count)
                {
                    for (int i = 0; i < count; i++) pkg.entries[i].EpFlags = (EPFlags)file[flagsPos + 8 + i];
                }
            }
            return pkg;
        }

        /// <summary>An empty package in memory, saved with SaveAs.</summary>
        public static IPackage NewPackage(int APIversion) { return new Package(null, false); }

        /// <summary>The file is not held open, so there is nothing to release; null is allowed.</summary>
        public static void ClosePackage(int APIversion, IPackage pkg) { }

        public IList<IResourceIndexEntry> GetResourceList { get { return new List<IResourceIndexEntry>(entries); } }

        public IResourceIndexEntry Find(string[] fieldNames, TypedValue[] values)
        {
            foreach (Entry e in entries) if (Matches(e, fieldNames, values)) return e;
            return null;
        }

        public IList<IResourceIndexEntry> FindAll(string[] fieldNames, TypedValue[] values)
        {
            List<IResourceIndexEntry> found = new List<IResourceIndexEntry>();
            foreach (Entry e in entries) if (Matches(e, fieldNames, values)) found.Add(e);
            return found;
        }

        private static bool Matches(Entry e, string[] fieldNames, TypedValue[] values)
        {
            for (int i = 0; i < fieldNames.Length; i++)
            {
                object v = typeof(Entry).GetProperty(fieldNames[i]).GetValue(e, null);
                if (!Equals(v, values[i].Value)) return false;
            }
            return true;
        }

        public IResourceIndexEntry AddResource(IResourceKey rk, Stream stream, bool rejectDups)
        {
            if (rejectDups && entries.Exists(x => x.ResourceType == rk.ResourceType && x.ResourceGroup == rk.ResourceGroup && x.Instance == rk.Instance))
                return null;
            Entry e = new Entry(rk.ResourceType, rk.ResourceGroup, rk.Instance);
            e.Unknown2 = 1;
            e.data = AResource.ReadAll(stream);
            e.memsize = (uint)e.data.Length;
            entries.Add(e);
            return e;
        }

        public void ReplaceResource(IResourceIndexEntry rie, IResource res)
        {
            Entry e = (Entry)rie;
            e.data = AResource.ReadAll(res.Stream);
            e.memsize = (uint)e.data.Length;
        }

        public void DeleteResource(IResourceIndexEntry rie)
        {
            if (rie == null) throw new ArgumentNullException("rie");
            entries.Remove((Entry)rie);
        }

        public void SavePackage()
        {
            if (path == null || !readwrite) throw new InvalidOperationException("The package was not opened for writing.");
            SaveAs(path);
        }

        public void SaveAs(string path)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(new byte[HeaderSize]);
            foreach (Entry e in entries)
            {
                e.offset = (uint)ms.Position;
                w.Write(e.data);
            }
            uint indexPos = (uint)ms.Position;
            if (entries.Count > 0) w.Write(0u);
            foreach (Entry e in entries)
            {
                w.Write(e.ResourceType); w.Write(e.ResourceGroup);
                w.Write((uint)(e.Instance >> 32)); w.Write((uint)e.Instance);
                w.Write(e.offset); w.Write((uint)e.data.Length | 0x80000000); w.Write(e.memsize);
                w.Write(e.Compressed); w.Write(e.Unknown2);
            }
            uint indexSize = (uint)ms.Position - indexPos;
            if (entries.Count > 0)
            {
                w.Write(Encoding.ASCII.GetBytes("EPFL")); w.Write(entries.Count);
                foreach (Entry e in entries) w.Write((byte)e.EpFlags);
            }
            ms.Position = 0; w.Write(Encoding.ASCII.GetBytes("DBPF")); w.Write(2u); w.Write(0u);
            ms.Position = 0x24; w.Write(entries.Count);
            ms.Position = 0x2C; w.Write(indexSize);
            ms.Position = 0x40; w.Write(indexPos);
            w.Flush();
            File.WriteAllBytes(path, ms.ToArray());
        }

        /// <summary>One index entry with its payload held in memory.</summary>
        private class Entry : AResourceIndexEntry
        {
            internal byte[] data = new byte[0];
            internal uint offset, memsize;

            internal Entry(uint type, uint group, ulong instance) { ResourceType = type; ResourceGroup = group; Instance = instance; }

            public override uint Chunkoffset { get { return offset; } }
            public override uint Filesize { get { return (uint)data.Length; } }
            public override uint Memsize { get { return memsize; } }
            public override ushort Compressed { get; set; }
            public override ushort Unknown2 { get; set; }
            public override EPFlags EpFlags { get; set; }
            public override Stream Stream { get { return new MemoryStream(data, false); } }
        }
    }
}
