/*
 * Tests the package-level wrappers against package files built with PackageFixtures.Make in fresh
 * folders, then reopens the saved files with Read and NameOf to check what was written. Each
 * wrapper that writes is disposed before its file is read back. The last two tests check TGI key
 * formatting and the hash and transpose helpers against fixed values.
 */
using System.IO;
using System.Text;
using S3PIWrapper;
using S3PIWrapper.DataTypes;
using S3PIWrapper.ObjectCloner;
using S3PIWrapper.Resource;
using Xunit;
using static LibraryTests.PackageFixtures;
using Shared = S3PIWrapper.Public_Shared_Data;

namespace LibraryTests
{
    /// <summary>002: Searcher, Cloner, Neighborhood.Browser, XMLTuningManager, TGI keys, hashes.</summary>
    public class S3PIWrapperTests
    {
        /// <summary>
        /// Resource type IDs the tests write, read back and look up by name.
        /// </summary>
        private const uint OBJD = 0x319E4F1D, NameMap = 0x0166038C, XmlTuning = 0x0333406C;

        [Fact]
        public void Searcher_reads_entries_names_them_finds_by_name_and_adds_or_replaces()
        {
            string file = Make(Path.Combine(Fixtures.NewFolder(), "a.package"),
                new Res(OBJD, 0, 0x11, new byte[] { 1, 2, 3 }), new Res(0x00B2D882, 5, 0x22, new byte[] { 9 }));
            Searcher searcher = new Searcher(file);
            Assert.Equal(2, searcher.GetResourceCount());
            // GetResource fills the entry by ResourceIndex: type, group, instance, size and data.
            Shared.ResourceEntryType entry = new Shared.ResourceEntryType { ResourceIndex = 0 };
            searcher.GetResource(ref entry);
            Assert.Equal((OBJD, 0u, 0x11ul, 3u), (entry.ResourceType, entry.ResourceGroup, entry.ResourceInstance, entry.Filesize));
            Assert.Equal(new byte[] { 1, 2, 3 }, entry.DataStream.ToArray());
            entry.ResourceName = "MyObject";
            // SetResourceName records the name; the checks at the end find it in a NameMap entry
            // at group 0, instance 0.
            searcher.SetResourceName(ref entry);
            // A lower-case part of the name is expected to find the resource.
            Shared.ResourceEntryType found = new Shared.ResourceEntryType { ResourceName = "myobj" };
            // FindResInstance is expected to show exactly one message box with empty text, which
            // the helper closes.
            Fixtures.OnUiThread(() => Assert.Equal(new[] { "" }, Fixtures.ClosingMessageBoxes(() => searcher.FindResInstance(ref found))));
            Assert.Equal(("MyObject", 0, 0x11ul), (found.ResourceName, found.ResourceIndex, found.ResourceInstance));
            // A new type and instance adds a resource.
            Shared.ResourceEntryType added = new Shared.ResourceEntryType { ResourceType = OBJD, ResourceInstance = 0x33, DataStream = new MemoryStream(new byte[] { 7 }) };
            Assert.True(searcher.AddResource(ref added));
            // The same type and instance as an existing entry replaces its data instead of adding.
            Shared.ResourceEntryType replaced = new Shared.ResourceEntryType { ResourceType = OBJD, ResourceInstance = 0x11, DataStream = new MemoryStream(new byte[] { 4, 4 }) };
            Assert.True(searcher.AddResource(ref replaced));
            searcher.Dispose();

            Assert.Equal(new byte[] { 4, 4 }, Read(file)[(OBJD, 0, 0x11)]);
            Assert.Equal(new byte[] { 7 }, Read(file)[(OBJD, 0, 0x33)]);
            Assert.Contains((NameMap, 0u, 0ul), Read(file).Keys);
            // Four entries: the two originals, the added one and the name map, so the replacement
            // added nothing.
            Assert.Equal(4, Read(file).Count);
            Assert.Equal("MyObject", NameOf(file, 0x11));
        }

        [Fact]
        public void Cloner_writes_a_new_package_with_its_resources_and_names()
        {
            string file = Path.Combine(Fixtures.NewFolder(), "clone.package");
            // The using block disposes the cloner before the file is read back.
            using (Cloner cloner = new Cloner(file))
            {
                Cloner.ResourceViewer viewer = new Cloner.ResourceViewer { ResType = OBJD, ResInstance = 0x44, ResUnknown2 = 1, ResStream = new MemoryStream(new byte[] { 5, 6 }), ResName = "Clone" };
                cloner.AddResource(ref viewer);
                Assert.True(viewer.ResourceAdded);
            }
            Assert.Equal(new byte[] { 5, 6 }, Read(file)[(OBJD, 0, 0x44)]);
            Assert.Equal("Clone", NameOf(file, 0x44));
            // Two entries: the resource and the name map that holds its name.
            Assert.Equal(2, Read(file).Count);

            S3PIWrapper.Catalog.Browser.CatalogObjectData data = new S3PIWrapper.Catalog.Browser.CatalogObjectData();
            Cloner reader = new Cloner(file);
            // Reads the catalog fields from OBJD bytes into data.
            reader.GetCatalogDataFromStream(new MemoryStream(CatalogTests.CatalogBytes(1, 2, 9.5f, 0, 0, 0, 0)), ref data);
            Assert.Equal(9.5f, data.ObjectData.CatalogPrice);
            data.ObjectData.CatalogPrice = 12f;
            // Applies data to a copy of the same bytes and returns the result, parsed again to
            // check the new price.
            byte[] updated = reader.UpdateCatalogDataFromStream(new MemoryStream(CatalogTests.CatalogBytes(1, 2, 9.5f, 0, 0, 0, 0)), ref data);
            Assert.Equal(12f, new CatalogResource.ObjectCatalogResource(0, new MemoryStream(updated)).CommonBlock.Price);
        }

        [Fact]
        public void Neighborhood_gives_thumbnail_and_name_streams_and_null_when_missing()
        {
            string file = Make(Path.Combine(Fixtures.NewFolder(), "hood.package"),
                new Res(OBJD, 0, 1, new byte[] { 1 }),
                new Res(0x0668F635, 0, 1, new byte[] { 0xFF, 0xD8 }),
                new Res(0x73E93EEB, 0, 0, Encoding.UTF8.GetBytes("Riverview"), 0xFFFF));
            S3PIWrapper.Neighborhood.Browser hood = new S3PIWrapper.Neighborhood.Browser(file);
            Assert.Equal(new byte[] { 0xFF, 0xD8 }, ((MemoryStream)hood.GetNeighborHood_Thumbnail()).ToArray());
            Assert.Equal("Riverview", Encoding.UTF8.GetString(((MemoryStream)hood.GetNeighborhood_Name_Description()).ToArray()));
            hood.Dispose();

            // A package with neither resource type: both getters return null.
            string empty = Make(Path.Combine(Fixtures.NewFolder(), "empty.package"), new Res(OBJD, 0, 1, new byte[] { 1 }));
            hood = new S3PIWrapper.Neighborhood.Browser(empty);
            Assert.Null(hood.GetNeighborHood_Thumbnail());
            Assert.Null(hood.GetNeighborhood_Name_Description());
            hood.Dispose();
        }

        [Fact]
        public void XMLTuningManager_writes_the_tuning_and_its_name_into_new_and_existing_packages()
        {
            string folder = Fixtures.NewFolder();
            string created = Path.Combine(folder, "new.package");
            // The file does not exist yet; the manager is expected to create it and import the
            // tuning.
            using (XMLTuningManager manager = new XMLTuningManager(created, new XMLTuningTGI(0, 0x55), "GlobalMod"))
                Assert.True(manager.WasXMLTuningImported);
            // The written tuning contains a kHave entry for the given name set to True.
            Assert.Contains("<kHaveGlobalMod value=\"True\" />", Encoding.UTF8.GetString(Read(created)[(XmlTuning, 0, 0x55)]));

            // An existing package already holding a one-byte tuning under the same key.
            string existing = Make(Path.Combine(folder, "old.package"), new Res(OBJD, 0, 1, new byte[] { 1 }), new Res(XmlTuning, 0, 0x55, new byte[] { 0 }));
            using (XMLTuningManager manager = new XMLTuningManager(existing, new XMLTuningTGI(0, 0x55), "GlobalMod"))
                Assert.True(manager.WasXMLTuningImported);
            // Still three entries: the OBJD, the replaced tuning and an added name map.
            Assert.Equal(3, Read(existing).Count);
            // A leading byte order mark is trimmed before checking for the XML declaration.
            Assert.StartsWith("<?xml", Encoding.UTF8.GetString(Read(existing)[(XmlTuning, 0, 0x55)]).TrimStart('\uFEFF'));
            Assert.Equal("GlobalMod", NameOf(existing, 0x55));
        }

        [Fact]
        public void TGI_keys_name_their_type_from_the_extension_list()
        {
            // ToString gives the type's short tag, then type, group and instance as zero-padded
            // hex.
            Assert.Equal("{OBJD-0x319E4F1D-0x00000000-0x0000000000000001}", new GenericTGI(OBJD, 0, 1).ToString());
            Assert.Equal(".nmap", new nmapTGI(7).TypeExt);
            // XMLTuningTGI fixes the type; its arguments become group and instance.
            Assert.Equal("{_XML-0x0333406C-0x00000002-0x0000000000000003}", new XMLTuningTGI(2, 3).ToString());
        }

        [Fact]
        public void Hashes_and_transposes()
        {
            // Fixed expected values for the 32-bit and 64-bit string hashes.
            Assert.Equal(0x439C2F4Bu, Shared.PublicFunctions.Hash32Bit("abc"));
            Assert.Equal(0xD8DCCA186BAFADCBul, Shared.PublicFunctions.Hash64Bit("ABC"));
            // Convert_String_To_Instance gives the same value as Hash64Bit for the same string.
            Assert.Equal(Shared.PublicFunctions.Hash64Bit("abc"), Shared.PublicFunctions.Convert_String_To_Instance("abc"));
            // Hash32BitTranspose swaps the two 16-bit halves; Hash64BitTranspose swaps the two
            // 32-bit halves.
            Assert.Equal(0x56781234u, Shared.PublicFunctions.Hash32BitTranspose(0x12345678));
            Assert.Equal(0x0000000200000001ul, Shared.PublicFunctions.Hash64BitTranspose(0x0000000100000002));
            // An instance is written as 0x followed by 16 upper-case hex digits.
            Assert.Equal("0x0000000000000AB1", Shared.NumericFormatFunctions.ResourceInstance_Int_To_Hex(0xAB1));
        }
    }
}
