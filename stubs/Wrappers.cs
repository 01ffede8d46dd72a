// STAND-IN: a small working replacement for the outside library's resource wrappers, the
// wrapper dealer and the extension list, written from the callers in this repository only.
// Serialised forms chosen by this stand-in (the project never parses them):
//   name map (0x0166038C): u32 version 1, u32 count, then u64 instance, u32 byte count, UTF-8 name.
//   script (0x073FAA07):   u8 version 1, u8 Unknown1, u32 Unknown2, u32 assembly size, assembly bytes.
//   string table:          "STBL", u8 version 2, u16 0, u32 count, 6 zero bytes; then u64 key,
//                          u32 character count, UTF-16LE characters (the layout 003 writes).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using s3pi.Interfaces;

namespace s3pi.DefaultResource
{
    /// <summary>Registers nothing: the dealer falls back to the default resource by itself.</summary>
    public class DefaultResourceHandler
    {
        public DefaultResourceHandler() { }
    }

    /// <summary>
    /// A resource that is a map from instance to text; Add throws on a duplicate key, the indexer
    /// overwrites, and every edit shows in Stream.
    /// </summary>
    public abstract class StringMapResource : AResource, IDictionary<ulong, string>
    {
        protected readonly Dictionary<ulong, string> map = new Dictionary<ulong, string>();

        protected StringMapResource(int APIversion) : base(APIversion, null) { }

        public string this[ulong key] { get { return map[key]; } set { map[key] = value; dirty = true; } }
        public ICollection<ulong> Keys { get { return map.Keys; } }
        public ICollection<string> Values { get { return map.Values; } }
        public int Count { get { return map.Count; } }
        public bool IsReadOnly { get { return false; } }
        public void Add(ulong key, string value) { map.Add(key, value); dirty = true; }
        public void Add(KeyValuePair<ulong, string> item) { Add(item.Key, item.Value); }
        public void Clear() { map.Clear(); dirty = true; }
        public bool Contains(KeyValuePair<ulong, string> item) { return ((ICollection<KeyValuePair<ulong, string>>)map).Contains(item); }
        public bool ContainsKey(ulong key) { return map.ContainsKey(key); }
        public void CopyTo(KeyValuePair<ulong, string>[] array, int arrayIndex) { ((ICollection<KeyValuePair<ulong, string>>)map).CopyTo(array, arrayIndex); }
        public IEnumerator<KeyValuePair<ulong, string>> GetEnumerator() { return map.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return map.GetEnumerator(); }
        public bool Remove(ulong key) { dirty = true; return map.Remove(key); }
        public bool Remove(KeyValuePair<ulong, string> item) { dirty = true; return ((ICollection<KeyValuePair<ulong, string>>)map).Remove(item); }
        public bool TryGetValue(ulong key, out string value) { return map.TryGetValue(key, out value); }
    }

    /// <summary>The raw payload of any resource.</summary>
    public class DefaultResource : AResource
    {
        private readonly byte[] data;
        public DefaultResource(int APIversion, Stream s) : base(APIversion, null) { data = ReadAll(s); }
        protected override Stream UnParse() { return new MemoryStream(data); }
    }
}

namespace s3pi.WrapperDealer
{
    /// <summary>Hands out the wrapper that fits an entry's resource type.</summary>
    public static class WrapperDealer
    {
        private static readonly Dictionary<uint, Func<Stream, IResource>> wrappers = new Dictionary<uint, Func<Stream, IResource>>
        {
            { 0x0166038C, s => new NameMapResource.NameMapResource(0, s) },
            { 0x073FAA07, s => new ScriptResource.ScriptResource(0, s) },
        };

        public static IResource GetResource(int APIversion, IPackage pkg, IResourceIndexEntry rie)
        {
            return GetResource(APIversion, pkg, rie, false);
        }

        public static IResource GetResource(int APIversion, IPackage pkg, IResourceIndexEntry rie, bool AlwaysDefault)
        {
            Stream s = rie.Stream;
            Func<Stream, IResource> make;
            if (!AlwaysDefault && wrappers.TryGetValue(rie.ResourceType, out make)) return make(s);
            return new s3pi.DefaultResource.DefaultResource(APIversion, s);
        }
    }
}

namespace s3pi.Extensions
{
    /// <summary>A resource key with a name; only the conversion from a key is used.</summary>
    public struct TGIN
    {
        public uint ResType, ResGroup;
        public ulong ResInstance;

        public static explicit operator TGIN(AResourceKey rk)
        {
            if (rk == null) throw new ArgumentNullException("rk");
            TGIN t = new TGIN();
            t.ResType = rk.ResourceType; t.ResGroup = rk.ResourceGroup; t.ResInstance = rk.Instance;
            return t;
        }
    }

    /// <summary>
    /// Resource type names read from Extensions.txt beside this assembly: one type a line, the
    /// key ("0x" and eight upper-case hex digits, or "*") then its name, extension and more,
    /// separated by blanks.
    /// </summary>
    public static class ExtList
    {
        private static Dictionary<string, List<string>> ext;

        public static Dictionary<string, List<string>> Ext
        {
            get
            {
                if (ext == null)
                {
                    Dictionary<string, List<string>> d = new Dictionary<string, List<string>>();
                    string file = Path.Combine(Path.GetDirectoryName(typeof(ExtList).Assembly.Location), "Extensions.txt");
                    foreach (string line in File.ReadAllLines(file))
                    {
                        string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                        if (parts.Length < 2 || parts[0].StartsWith("#")) continue;
                        d[parts[0]] = new List<string>(parts).GetRange(1, parts.Length - 1);
                    }
                    ext = d;
                }
                return ext;
            }
        }
    }
}

namespace NameMapResource
{
    /// <summary>Instance to name map; edits show in Stream.</summary>
    public class NameMapResource : s3pi.DefaultResource.StringMapResource
    {
        public NameMapResource(int APIversion, Stream s) : base(APIversion)
        {
            byte[] data = ReadAll(s);
            if (data.Length == 0) return;
            BinaryReader r = new BinaryReader(new MemoryStream(data));
            r.ReadUInt32();
            int count = r.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                ulong key = r.ReadUInt64();
                map[key] = Encoding.UTF8.GetString(r.ReadBytes(r.ReadInt32()));
            }
        }

        protected override Stream UnParse()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(1u); w.Write(map.Count);
            foreach (KeyValuePair<ulong, string> kv in map)
            {
                byte[] name = Encoding.UTF8.GetBytes(kv.Value);
                w.Write(kv.Key); w.Write(name.Length); w.Write(name);
            }
            w.Flush();
            return ms;
        }
    }
}

namespace StblResource
{
    /// <summary>String table.</summary>
    public class StblResource : s3pi.DefaultResource.StringMapResource
    {
        public StblResource(int APIversion, Stream s) : base(APIversion)
        {
            byte[] data = ReadAll(s);
            if (data.Length == 0) return;
            BinaryReader r = new BinaryReader(new MemoryStream(data));
            if (data.Length < 17 || Encoding.ASCII.GetString(r.ReadBytes(4)) != "STBL") throw new InvalidDataException("Not a string table.");
            r.ReadByte(); r.ReadUInt16();
            uint count = r.ReadUInt32();
            r.ReadBytes(6);
            for (uint i = 0; i < count; i++)
            {
                ulong key = r.ReadUInt64();
                int chars = r.ReadInt32();
                map.Add(key, Encoding.Unicode.GetString(r.ReadBytes(chars * 2)));
            }
        }

        protected override Stream UnParse()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(Encoding.ASCII.GetBytes("STBL")); w.Write((byte)2); w.Write((ushort)0);
            w.Write((uint)map.Count); w.Write(new byte[6]);
            foreach (KeyValuePair<ulong, string> kv in map)
            {
                w.Write(kv.Key); w.Write(kv.Value.Length); w.Write(Encoding.Unicode.GetBytes(kv.Value));
            }
            w.Flush();
            return ms;
        }
    }
}

namespace ScriptResource
{
    /// <summary>A script resource holding one .NET assembly.</summary>
    public class ScriptResource : AResource
    {
        private byte[] assembly = new byte[0];
        private byte unknown1;
        private uint unknown2;

        public ScriptResource(int APIversion, Stream s) : base(APIversion, null)
        {
            byte[] data = ReadAll(s);
            if (data.Length == 0) return;
            BinaryReader r = new BinaryReader(new MemoryStream(data));
            r.ReadByte();
            unknown1 = r.ReadByte();
            unknown2 = r.ReadUInt32();
            assembly = r.ReadBytes(r.ReadInt32());
        }

        protected override Stream UnParse()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write((byte)1); w.Write(unknown1); w.Write(unknown2); w.Write(assembly.Length); w.Write(assembly);
            w.Flush();
            return ms;
        }

        /// <summary>A fresh reader at position 0 on every read; the setter takes the reader's whole stream.</summary>
        public BinaryReader Assembly
        {
            get { return new BinaryReader(new MemoryStream(assembly, false)); }
            set { assembly = ReadAll(value.BaseStream); dirty = true; }
        }

        public byte Unknown1 { get { return unknown1; } set { unknown1 = value; dirty = true; } }
        public uint Unknown2 { get { return unknown2; } set { unknown2 = value; dirty = true; } }
    }
}

namespace TextResource
{
    /// <summary>A text resource: the whole buffer it is given, whatever the stream's position.</summary>
    public class TextResource : AResource
    {
        private readonly byte[] data;
        public TextResource(int APIversion, Stream s) : base(APIversion, null) { data = ReadAll(s); }
        protected override Stream UnParse() { return new MemoryStream(data); }
    }
}
