// STAND-IN: a small working replacement for the outside library's catalog resource wrappers,
// written from the callers in this repository only. All four catalog kinds share one layout
// (little-endian); the TGI list sits at a fixed place, so editing a field never moves it:
//   0x00 u32 version, 0x04 u32 TGI list offset counted from 0x08 (always 0x3C),
//   0x08 u64 name GUID, 0x10 u64 description GUID, 0x18 f32 price, 0x1C u32 build category,
//   0x20 u32 room category, 0x24 u64 room sub-category, 0x2C u32 function category,
//   0x30 u64 function sub-category, 0x38 u32 slot placement, 0x3C u32 OBJK index,
//   0x40 u32 material count, 0x44 TGI list: u32 count, then u32 type, u32 group, u64 instance
//   each; then the name and the description (u32 character count, UTF-16LE characters each),
//   then one u32 per material.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using s3pi.Interfaces;

namespace CatalogResource
{
    /// <summary>Registers nothing: the dealer knows its wrappers.</summary>
    public class CatalogResourceHandler
    {
        public CatalogResourceHandler() { }
    }

    /// <summary>Name, description, their string-table GUIDs and the price.</summary>
    public class CatalogCommonBlock
    {
        private readonly EventHandler changed;
        private string name = "", desc = "";
        private ulong nameGUID, descGUID;
        private float price;

        internal CatalogCommonBlock(EventHandler changed) { this.changed = changed; }

        public string Name { get { return name; } set { name = value; changed(this, EventArgs.Empty); } }
        public string Desc { get { return desc; } set { desc = value; changed(this, EventArgs.Empty); } }
        public ulong NameGUID { get { return nameGUID; } set { nameGUID = value; changed(this, EventArgs.Empty); } }
        public ulong DescGUID { get { return descGUID; } set { descGUID = value; changed(this, EventArgs.Empty); } }
        public float Price { get { return price; } set { price = value; changed(this, EventArgs.Empty); } }
    }

    /// <summary>The layout every catalog kind shares (see the top of this file).</summary>
    public abstract class CatalogResourceBase : AResource
    {
        private const uint TGIListOffset = 0x3C;
        private uint version = 1;
        protected uint buildCategory, roomCategory, functionCategory, slotPlacement, objkIndex;
        protected ulong roomSubCategory, functionSubCategory;
        private readonly List<uint> materials = new List<uint>();
        private readonly List<TGIBlock> tgiBlocks = new List<TGIBlock>();

        protected CatalogResourceBase(int APIversion, Stream s) : base(APIversion, null)
        {
            CommonBlock = new CatalogCommonBlock(OnResourceChanged);
            byte[] data = ReadAll(s);
            if (data.Length == 0) return;
            BinaryReader r = new BinaryReader(new MemoryStream(data));
            version = r.ReadUInt32();
            uint tgiOffset = r.ReadUInt32();
            ulong nameGUID = r.ReadUInt64(), descGUID = r.ReadUInt64();
            float price = r.ReadSingle();
            buildCategory = r.ReadUInt32(); roomCategory = r.ReadUInt32(); roomSubCategory = r.ReadUInt64();
            functionCategory = r.ReadUInt32(); functionSubCategory = r.ReadUInt64();
            slotPlacement = r.ReadUInt32(); objkIndex = r.ReadUInt32();
            int materialCount = r.ReadInt32();
            r.BaseStream.Position = 8 + tgiOffset;
            int count = r.ReadInt32();
            for (int i = 0; i < count; i++)
                tgiBlocks.Add(new TGIBlock(0, OnResourceChanged, r.ReadUInt32(), r.ReadUInt32(), r.ReadUInt64()));
            string name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadInt32() * 2));
            string desc = Encoding.Unicode.GetString(r.ReadBytes(r.ReadInt32() * 2));
            for (int i = 0; i < materialCount; i++) materials.Add(r.ReadUInt32());
            CommonBlock.Name = name; CommonBlock.Desc = desc;
            CommonBlock.NameGUID = nameGUID; CommonBlock.DescGUID = descGUID; CommonBlock.Price = price;
            stream = new MemoryStream(data);
            dirty = false;
        }

        protected override Stream UnParse()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(version); w.Write(TGIListOffset);
            w.Write(CommonBlock.NameGUID); w.Write(CommonBlock.DescGUID); w.Write(CommonBlock.Price);
            w.Write(buildCategory); w.Write(roomCategory); w.Write(roomSubCategory);
            w.Write(functionCategory); w.Write(functionSubCategory); w.Write(slotPlacement); w.Write(objkIndex);
            w.Write(materials.Count);
            w.Write(tgiBlocks.Count);
            foreach (TGIBlock t in tgiBlocks) { w.Write(t.ResourceType); w.Write(t.ResourceGroup); w.Write(t.Instance); }
            w.Write(CommonBlock.Name.Length); w.Write(Encoding.Unicode.GetBytes(CommonBlock.Name));
            w.Write(CommonBlock.Desc.Length); w.Write(Encoding.Unicode.GetBytes(CommonBlock.Desc));
            foreach (uint m in materials) w.Write(m);
            w.Flush();
            return ms;
        }

        public CatalogCommonBlock CommonBlock { get; private set; }
        public IList<uint> Materials { get { return materials; } }
        public uint OBJKIndex { get { return objkIndex; } }
        public IList<TGIBlock> TGIBlocks { get { return tgiBlocks; } }
    }

    public class FenceCatalogResource : CatalogResourceBase { public FenceCatalogResource(int APIversion, Stream s) : base(APIversion, s) { } }
    public class StairsCatalogResource : CatalogResourceBase { public StairsCatalogResource(int APIversion, Stream s) : base(APIversion, s) { } }
    public class FireplaceCatalogResource : CatalogResourceBase { public FireplaceCatalogResource(int APIversion, Stream s) : base(APIversion, s) { } }

    /// <summary>An object catalog entry with its sort flags.</summary>
    public class ObjectCatalogResource : CatalogResourceBase
    {
        public enum BuildCategory : uint { }
        public enum RoomCategory : uint { }
        public enum RoomSubCategory : ulong { }
        public enum FunctionCategory : uint { }
        public enum FunctionSubCategory : ulong { }
        public enum SlotPlacement : uint { }

        public ObjectCatalogResource(int APIversion, Stream s) : base(APIversion, s) { }

        public BuildCategory BuildCategoryFlags { get { return (BuildCategory)buildCategory; } set { buildCategory = (uint)value; dirty = true; } }
        public RoomCategory RoomCategoryFlags { get { return (RoomCategory)roomCategory; } set { roomCategory = (uint)value; dirty = true; } }
        public RoomSubCategory RoomSubCategoryFlags { get { return (RoomSubCategory)roomSubCategory; } set { roomSubCategory = (ulong)value; dirty = true; } }
        public FunctionCategory FunctionCategoryFlags { get { return (FunctionCategory)functionCategory; } set { functionCategory = (uint)value; dirty = true; } }
        public FunctionSubCategory FunctionSubCategoryFlags { get { return (FunctionSubCategory)functionSubCategory; } set { functionSubCategory = (ulong)value; dirty = true; } }
        public SlotPlacement SlotPlacementFlags { get { return (SlotPlacement)slotPlacement; } set { slotPlacement = (uint)value; dirty = true; } }
    }
}
