/*
 * Tests the catalog Browser and SortFlags on packages written to a temporary game folder.
 * CatalogBytes and StringTable build catalog entries plus a string table keyed by the entries'
 * name and description ids. CacheSystem.DataCache and Public_Shared_Data.GamePath are static and
 * are set before each Browser is made. The browser tests run on the shared UI thread and release
 * the browser and the thumbnail package at the end. The remaining tests call static Browser
 * helpers and SortFlags on plain buffers.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using S3PIWrapper;
using S3PIWrapper.Catalog;
using Xunit;
using static LibraryTests.PackageFixtures;

namespace LibraryTests
{
    /// <summary>002: Catalog.Browser on a package made for the test, and Catalog.SortFlags.</summary>
    public class CatalogTests
    {
        private const uint OBJD = 0x319E4F1D, Fence = 0x0418FE2A, Stairs = 0x049CA4CD, Fireplace = 0x04F3CC01, STBL = 0x220557DA;
        /// <summary>
        /// The room sub-flag that SortFlags names Beds; the bed entry carries it as its function
        /// sub flags.
        /// </summary>
        private const ulong Beds = 0x040000000000;

        /// <summary>A catalog resource in the stand-in's layout (stubs/CatalogResource.cs).</summary>
        internal static byte[] CatalogBytes(ulong nameGuid, ulong descGuid, float price, uint build, uint function, ulong functionSub, uint objk, params (uint, uint, ulong)[] tgis)
        {
            // Fields in write order: two u32 header values; the name and description ids as u64;
            // the price as a float; the build flags; a zero u32 and a zero u64; the function flags
            // as u32; the function sub flags as u64; a zero u32; the OBJK index; and a zero int.
            // The TGI count follows at offset 68.
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(1u); w.Write(0x3Cu); w.Write(nameGuid); w.Write(descGuid); w.Write(price);
            w.Write(build); w.Write(0u); w.Write(0ul); w.Write(function); w.Write(functionSub); w.Write(0u); w.Write(objk); w.Write(0);
            w.Write(tgis.Length);
            // Each TGI takes 16 bytes: type and group as u32, then the instance as u64.
            foreach ((uint t, uint g, ulong i) in tgis) { w.Write(t); w.Write(g); w.Write(i); }
            w.Write(0); w.Write(0);
            return ms.ToArray();
        }

        private static byte[] StringTable(params (ulong, string)[] entries)
        {
            // Add throws on a duplicate key, so each id may appear only once. AsBytes then
            // serialises the table in StblResource's layout.
            StblResource.StblResource table = new StblResource.StblResource(0, null);
            foreach ((ulong key, string text) in entries) table.Add(key, text);
            return table.AsBytes;
        }

        private static CacheSystem._CacheType Cached(string folder, string file, string name)
        {
            return new CacheSystem._CacheType { Cached_FilePath = folder, Cached_FileName = file, Cached_ResourceName = name };
        }

        /// <summary>
        /// GetCatalogData fills ObjectData and ResName from the package name, resource index, type
        /// and instance set here.
        /// </summary>
        private static Browser.CatalogObjectData Read(Browser browser, string package, int index, uint type, ulong instance)
        {
            Browser.CatalogObjectData data = new Browser.CatalogObjectData { PackageName = package };
            data.ObjectData.ResourceIndex = index; data.ObjectData.ResType = type; data.ObjectData.Instance = instance;
            browser.GetCatalogData(ref data);
            return data;
        }

        [Fact]
        public void GetCatalogData_reads_price_texts_thumbnail_and_category_of_each_kind()
        {
            Fixtures.OnUiThread(() =>
            {
                string folder = Fixtures.NewFolder();
                Directory.CreateDirectory(Path.Combine(folder, "Thumbnails"));
                // Thumbnails are expected to match by instance and to be indexed by position in
                // this package. Bed instance 1 matches the second entry (index 1, payload F1).
                // Fence 2 matches the first entry (index 0). Fireplace 4 matches the third entry
                // (index 2). Stairs 3 matches none (index -1, no stream).
                Make(Path.Combine(folder, "Thumbnails", "AllThumbnails.package"),
                    new Res(0x2653E3CA, 0, 2, new byte[] { 0xF2 }), new Res(0x0580A2B6, 0, 1, new byte[] { 0xF1 }), new Res(0x05B1769A, 0, 4, new byte[] { 0xF4 }));
                // Ids 0x4444, 0x7777 and 0x8888 are absent from the table, and 0x6666 maps to an
                // empty string; the assertions below show how each gap is filled.
                string file = Make(Path.Combine(folder, "catalog.package"),
                    new Res(OBJD, 0, 1, CatalogBytes(0x1111, 0x2222, 125f, 0, 2048, Beds, 0, (0x02DC343F, 0, 9))),
                    new Res(Fence, 0, 2, CatalogBytes(0x3333, 0x4444, 10f, 0, 0, 0, 0)),
                    new Res(Stairs, 0, 3, CatalogBytes(0x5555, 0x6666, 20f, 0, 0, 0, 0)),
                    new Res(Fireplace, 0, 4, CatalogBytes(0x7777, 0x8888, 30f, 0, 0, 0, 0)),
                    new Res(STBL, 0, 0xF16B00BA8342F, StringTable((0x1111, "Bed"), (0x2222, "A soft bed"), (0x3333, "Fence"), (0x5555, "Stairs"), (0x6666, "")), 0xFFFF));
                Public_Shared_Data.GamePath = folder;
                string package = folder + "\\catalog.package";
                // Resource names come from the cached entries of the same package, in resource
                // order. The leading other.package entry is passed over, so resource index 3 gives
                // FireRes.
                CacheSystem.DataCache = new List<CacheSystem._CacheType> { Cached(folder, "other.package", "Other") };
                CacheSystem.DataCache.AddRange(new[] { "BedRes", "FenceRes", "StairsRes", "FireRes", "StblRes" }.Select(n => Cached(folder, "catalog.package", n)));
                Browser browser = new Browser(file);
                try
                {
                    Browser.CatalogObjectData bed = Read(browser, package, 0, OBJD, 1);
                    Assert.Equal((125f, "Bed", "A soft bed", "BedRes"), (bed.ObjectData.CatalogPrice, bed.ObjectData.CatalogName, bed.ObjectData.CatalogDescription, bed.ResName));
                    Assert.Equal(("Comfort", "Beds"), (bed.ObjectData.CatalogFunctionCategoryFlags, bed.ObjectData.CatalogCategorySubFlags));
                    Assert.Equal(1, bed.ObjectData.CatalogThumbnailIndex);
                    Assert.Equal(new byte[] { 0xF1 }, ((MemoryStream)bed.ObjectData.CatalogThumbnail).ToArray());

                    Browser.CatalogObjectData fence = Read(browser, package, 1, Fence, 2);
                    // A missing description reads "none", while the stairs' empty one stays empty.
                    // Fence and fireplace get sub categories by resource type even though their
                    // flags are zero.
                    Assert.Equal((10f, "Fence", "none", "Fences", 0), (fence.ObjectData.CatalogPrice, fence.ObjectData.CatalogName, fence.ObjectData.CatalogDescription, fence.ObjectData.CatalogCategorySubFlags, fence.ObjectData.CatalogThumbnailIndex));

                    Browser.CatalogObjectData stairs = Read(browser, package, 2, Stairs, 3);
                    Assert.Equal((20f, "Stairs", "", -1), (stairs.ObjectData.CatalogPrice, stairs.ObjectData.CatalogName, stairs.ObjectData.CatalogDescription, stairs.ObjectData.CatalogThumbnailIndex));
                    Assert.Null(stairs.ObjectData.CatalogThumbnail);

                    Browser.CatalogObjectData fire = Read(browser, package, 3, Fireplace, 4);
                    // The fireplace's name id is missing from the table, so its name falls back to
                    // the cached resource name.
                    Assert.Equal((30f, "FireRes", "Fireplaces", 2), (fire.ObjectData.CatalogPrice, fire.ObjectData.CatalogName, fire.ObjectData.CatalogCategorySubFlags, fire.ObjectData.CatalogThumbnailIndex));

                    CacheSystem.ObjectDataCache = new List<CacheSystem._ObjectCacheType> { new CacheSystem._ObjectCacheType { Cached_ObjectData = new CacheSystem.CatalogData { Cached_ResType = OBJD } } };
                    // With one cached object of OBJD type, the sort flags at 0,0 are the bed's
                    // function flags exactly as CatalogBytes wrote them.
                    Browser.SortFlags_ReturnType flags = browser.GetSortFlagsAtIndex(0, 0);
                    Assert.Equal((2048u, Beds), (flags.FunctionSortFlags, flags.FunctionSubSortFlags));

                    // Both helpers are static. The thumbnail read needs the thumbnail package
                    // still open, so it runs before the finally closes it.
                    Assert.Equal(new byte[] { 0xF4 }, ((MemoryStream)Browser.GetCatalogThumbnailAtIndex(2)).ToArray());
                    Assert.Equal(CatalogBytes(0x3333, 0x4444, 10f, 0, 0, 0, 0), ((MemoryStream)Browser.GetCatalogStreamAtIndex(file, 1)).ToArray());
                }
                finally
                {
                    // Placed in finally so that a failed assertion still releases the browser and
                    // the shared thumbnail package before the next test.
                    browser.Dispose();
                    Browser.CloseThumbnailPackage();
                }
            });
        }

        [Fact]
        public void The_last_cached_entry_names_its_empty_named_resource_and_a_game_without_thumbnails_gives_none()
        {
            Fixtures.OnUiThread(() =>
            {
                string folder = Fixtures.NewFolder();
                string file = Make(Path.Combine(folder, "solo.package"),
                    new Res(OBJD, 0, 1, CatalogBytes(0x1111, 0x2222, 1f, 0, 0, 0, 0)),
                    new Res(STBL, 0, 0xF16B00BA8342F, StringTable((0x1111, ""), (0x2222, "Desc")), 0xFFFF));
                Public_Shared_Data.GamePath = folder;
                // solo.package is the last cached entry and its name id maps to an empty string,
                // so the name becomes SoloRes. With no Thumbnails folder, the thumbnail index is
                // -1.
                CacheSystem.DataCache = new List<CacheSystem._CacheType> { Cached(folder, "other.package", "Other"), Cached(folder, "solo.package", "SoloRes") };
                Browser browser = new Browser(file);
                Browser.CatalogObjectData solo = Read(browser, folder + "\\solo.package", 0, OBJD, 1);
                browser.Dispose();
                Browser.CloseThumbnailPackage();
                Assert.Equal(("SoloRes", "SoloRes", "Desc", 1f, -1), (solo.ResName, solo.ObjectData.CatalogName, solo.ObjectData.CatalogDescription, solo.ObjectData.CatalogPrice, solo.ObjectData.CatalogThumbnailIndex));
                Assert.Null(solo.ObjectData.CatalogThumbnail);
            });
        }

        [Fact]
        public void Object_catalog_TGI_list_reads_and_changes_an_instance()
        {
            MemoryStream data = new MemoryStream(CatalogBytes(1, 2, 3f, 0, 0, 0, 1, (0x01661233, 0, 5), (0x02DC343F, 7, 6)));
            // Two TGIs are written. Block 1 reads back as stored, an index past the end gives
            // instance 0, and the OBJK index is the value written into the header.
            Assert.Equal(2, Browser.GetTGIBlockCount(data));
            Assert.Equal((0x02DC343Fu, 7u, 6ul), (Browser.GetTGIBLock(data, 1).Type, Browser.GetTGIBLock(data, 1).Group, Browser.GetTGIBLock(data, 1).Instance));
            Assert.Equal(0ul, Browser.GetTGIBLock(data, 5).Instance);
            Assert.Equal(1u, Browser.GetIndexOfOBJK(data));
            // The change is made on a copy of the bytes; only block 1's instance moves, and block
            // 0 keeps 5.
            MemoryStream changed = (MemoryStream)Browser.UpdateTGIBlockInstanceAtIndex(new MemoryStream(data.ToArray()), 1, 0xABCDEF);
            Assert.Equal(0xABCDEFul, Browser.GetTGIBLock(changed, 1).Instance);
            Assert.Equal(5ul, Browser.GetTGIBLock(changed, 0).Instance);
        }

        [Fact]
        public void TGI_key_bytes_are_found_and_patched()
        {
            byte[] key = Browser.Get_TGI_Key("0x319E4F1D", "0x0", "0x10");
            // Sixteen little-endian bytes: type and group as u32, then the instance as u64, so
            // 0x319E4F1D becomes 1D 4F 9E 31.
            Assert.Equal(new byte[] { 0x1D, 0x4F, 0x9E, 0x31, 0, 0, 0, 0, 0x10, 0, 0, 0, 0, 0, 0, 0 }, key);
            byte[] buffer = new byte[40];
            key.CopyTo(buffer, 2); key.CopyTo(buffer, 20);
            Assert.Equal(2, Browser.IndexOf_TGI_Key(buffer, key));
            Assert.Equal(new List<int> { 2, 20 }, Browser.IndexOf_Mult_TGI_Key(buffer, key));
            // With no match, the single search gives -1, but the multiple search gives null rather
            // than an empty list.
            Assert.Equal(-1, Browser.IndexOf_TGI_Key(new byte[20], key));
            Assert.Null(Browser.IndexOf_Mult_TGI_Key(new byte[20], key));
            byte[] other = Browser.Get_TGI_Key("1", "2", "3");
            // Patching a clone at offset 2 leaves the copy at 20 as the first match. Patching the
            // original at both offsets leaves no match.
            Assert.Equal(20, Browser.IndexOf_TGI_Key(Browser.Update_TGI((byte[])buffer.Clone(), other, 2), key));
            Assert.Null(Browser.IndexOf_Mult_TGI_Key(Browser.Update_Multi_TGI(buffer, other, new List<int> { 2, 20 }), key));
        }

        [Fact]
        public void Sort_flags_name_known_values_and_call_others_unknown()
        {
            // Values without a name, 0 included, give Unknown.
            Assert.Equal(("Doors", "Unknown"), (SortFlags.ConvertBuildFlagsToString(2), SortFlags.ConvertBuildFlagsToString(6)));
            Assert.Equal(("Living", "Unknown"), (SortFlags.ConvertRoomFlagsToString(2), SortFlags.ConvertRoomFlagsToString(10)));
            Assert.Equal(("Beds", "Unknown"), (SortFlags.ConvertRoomSubFlagsToString(0x0000040000000000), SortFlags.ConvertRoomSubFlagsToString(0)));
            Assert.Equal(("Comfort", "Unknown"), (SortFlags.ConvertCategoryFlagsToString(2048), SortFlags.ConvertCategoryFlagsToString(16)));
            Assert.Equal(("Rugs", "Unknown"), (SortFlags.ConvertCategorySubFlagsToString(0x2000000000000000), SortFlags.ConvertCategorySubFlagsToString(0x6000000)));
        }
    }
}
