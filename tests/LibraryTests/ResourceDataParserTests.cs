/*
 * Tests each resource parser against byte streams written in the test with BinaryWriter, so every
 * field offset is known in advance. Shared helpers lay out a TGI list, a scene graph header with
 * one internal chunk, and Rewritten, the 16 bytes a TGI block holds after being set to 1, 2, 3.
 * Each test reads fields through a parser, edits some of them, then compares the parser's
 * DataStream at the recorded offsets or parses it again. Tests whose parsers may open message
 * boxes run on the UI thread and assert that none appeared.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using CatalogResource;
using S3PIWrapper;
using S3PIWrapper.ResourceDataParser;
using S3PIWrapper.ResourceDataParser.Parser;
using Xunit;
using static LibraryTests.PackageFixtures;

namespace LibraryTests
{
    /// <summary>003: every parser on byte streams made for the test.</summary>
    public class ResourceDataParserTests
    {
        /// <summary>
        /// Runs the writer on a fresh memory stream and returns its bytes; Flush comes first so
        /// nothing the writer buffers is left out.
        /// </summary>
        private static byte[] Bytes(Action<BinaryWriter> write)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            write(w);
            w.Flush();
            return ms.ToArray();
        }

        /// <summary>
        /// A TGI list: an int count, then type, group and 64-bit instance per entry, 16 bytes each.
        /// </summary>
        private static void Tgis(BinaryWriter w, params (uint, uint, ulong)[] tgis)
        {
            w.Write(tgis.Length);
            foreach ((uint t, uint g, ulong i) in tgis) { w.Write(t); w.Write(g); w.Write(i); }
        }

        /// <summary>A scene graph header: one internal chunk at chunkOffset, then the given external resources.</summary>
        private static void SceneGraph(BinaryWriter w, uint chunkOffset, params (ulong, uint, uint)[] externals)
        {
            // Five uint header fields; the fourth is the external count and the fifth is 1 for the
            // single internal chunk.
            w.Write(3u); w.Write(0u); w.Write(0u); w.Write((uint)externals.Length); w.Write(1u);
            // The internal chunk's instance, type and group; tests read 0x1234 back as the chunk's
            // I64.
            w.Write(0x1234ul); w.Write(0x01661233u); w.Write(0u);
            // External resources go instance first, then type and group, unlike the
            // type-group-instance order in Tgis.
            foreach ((ulong i, uint t, uint g) in externals) { w.Write(i); w.Write(t); w.Write(g); }
            // Chunk offset and size close the header, which is 44 bytes with no externals and 16
            // more per external.
            w.Write(chunkOffset); w.Write(8u);
        }

        /// <summary>
        /// Copies count bytes starting at offset from the stream's whole buffer, whatever its
        /// current position.
        /// </summary>
        private static byte[] At(MemoryStream s, uint offset, int count) { return s.ToArray().Skip((int)offset).Take(count).ToArray(); }

        /// <summary>
        /// Matches the byte layout Tgis writes for type 1, group 2, instance 3.
        /// </summary>
        private static readonly byte[] Rewritten = Bytes(w => { w.Write(1u); w.Write(2u); w.Write(3ul); });

        [Fact]
        public void OBJK_reads_component_hashes_and_TGI_list_and_rewrites_a_block()
        {
            byte[] objk = Bytes(w =>
            {
                // Version 7, then two zero uints.
                w.Write(7u); w.Write(0u); w.Write(0u);
                // A count of 2, then two component hash values; the test expects the first to be
                // named kModelComponent and the second, unrecognised, Unknown kComponentType.
                w.Write((byte)2); w.Write(693430068u); w.Write(0x12345678u);
                // Two named entries, each an int-prefixed ASCII key and a byte; after 1 comes a
                // uint, after 0 another int-prefixed string.
                w.Write((byte)2);
                w.Write(4); w.Write(Encoding.ASCII.GetBytes("Node")); w.Write((byte)1); w.Write(5u);
                w.Write(3); w.Write(Encoding.ASCII.GetBytes("abc")); w.Write((byte)0); w.Write(2); w.Write(Encoding.ASCII.GetBytes("xy"));
                // A trailing zero byte, then the TGI list the parser reads.
                w.Write((byte)0);
                Tgis(w, (0x01661233, 0, 5), (0x736884B1, 7, 6));
            });
            OBJKParser parser = new OBJKParser(new MemoryStream(objk));
            Assert.Equal(7u, parser.Version);
            Assert.Equal(new[] { "kModelComponent", "Unknown kComponentType" }, parser.kComponentHashes.Select(c => c.kComponentName));
            // A fresh parse of the same bytes also holds two hashes, so parsing once does not
            // change what the next parser reads.
            Assert.Equal(2, new OBJKParser(new MemoryStream(objk)).kComponentHashes.Count);
            Assert.Equal(2, parser.TGIBlockCount());
            Assert.Equal((0x736884B1u, 7u, 6ul), (parser.TGIBlockList[1].TID, parser.TGIBlockList[1].GID, parser.TGIBlockList[1].I64));
            // The new values are passed as strings; the block's 16 bytes at TGIIndex must then
            // equal Rewritten, and I64 must show the new instance.
            parser.UpdateTGIBlockAtIndex(1, "1", "2", "3");
            Assert.Equal(Rewritten, At(parser.DataStream, (uint)parser.TGIBlockList[1].TGIIndex, 16));
            Assert.Equal(3ul, parser.TGIBlockList[1].I64);
            // A null field is refused with ArgumentNullException.
            Assert.Throws<ArgumentNullException>(() => parser.UpdateTGIBlockAtIndex(0, null, "2", "3"));

            // Dropping the version to 6 changes what is read: the test expects no TGI blocks and a
            // TGIOffset of 0.
            objk[0] = 6;
            OBJKParser old = new OBJKParser(new MemoryStream(objk));
            Assert.Equal((6u, 0, 0u), (old.Version, old.TGIBlockCount(), old.TGIOffset));
        }

        [Fact]
        public void MODL_and_MLOD_read_their_tables_and_rewrite_a_chunk_id()
        {
            Fixtures.OnUiThread(() =>
            {
                // One external resource makes the header 60 bytes, followed by eight zero bytes.
                MemoryStream modl = new MemoryStream(Bytes(w => { SceneGraph(w, 68, (0x77ul, 0x00B2D882u, 0u)); w.Write(0ul); }));
                MODLParser parser = null;
                // ClosingMessageBoxes is expected to return nothing, meaning construction showed
                // no message box.
                Assert.Empty(Fixtures.ClosingMessageBoxes(() => parser = new MODLParser(modl)));
                Assert.Equal((0x1234ul, 68u), (parser.SceneGraph.InternalChunks[0].I64, parser.SceneGraph.InternalChunks[0].ChunkOffset));
                Assert.Equal((0x77ul, 0x00B2D882u), (parser.SceneGraph.ExternalResources[0].I64, parser.SceneGraph.ExternalResources[0].TID));
                // Rewrites the 16 bytes at the chunk's Offset as instance 3, then type 1 and group
                // 2, the order checked on the next line.
                parser.UpdateInternalChunkInstanceAtOffset(parser.SceneGraph.InternalChunks[0].Offset, 3, 1, 2);
                Assert.Equal(Bytes(w => { w.Write(3ul); w.Write(1u); w.Write(2u); }), At(parser.DataStream, parser.SceneGraph.InternalChunks[0].Offset, 16));

                // No externals, so the 44-byte header ends where the chunk offset points.
                MemoryStream mlod = new MemoryStream(Bytes(w => { SceneGraph(w, 44); w.Write(0ul); }));
                MLODParser noExternals = null;
                Assert.Empty(Fixtures.ClosingMessageBoxes(() => noExternals = new MLODParser(mlod)));
                // With no externals the list is null, not empty.
                Assert.Null(noExternals.SceneGraph.ExternalResources);
                Assert.Single(noExternals.SceneGraph.InternalChunks);
                // MODLParser also reads these MLOD bytes without showing a message box.
                Assert.Empty(Fixtures.ClosingMessageBoxes(() => new MODLParser(new MemoryStream(mlod.ToArray()))));
            });
        }

        [Fact]
        public void VPXY_reads_its_chunk_and_TGI_list_and_rewrites_a_block()
        {
            byte[] vpxy = Bytes(w =>
            {
                // A header with no externals, so the VPXY block starts at byte 44.
                SceneGraph(w, 44);
                // The four-character tag, version 4, then two zero uints.
                w.Write(Encoding.ASCII.GetBytes("VPXY")); w.Write(4u); w.Write(0u); w.Write(0u);
                // The remaining fields are laid out in the order the parser walks them before it
                // reaches the TGI list.
                w.Write((byte)2); w.Write((byte)0); w.Write((byte)1); w.Write((byte)1); w.Write(0u); w.Write((byte)1); w.Write(9u);
                w.Write((byte)0); for (int i = 0; i < 7; i++) w.Write(0u);
                w.Write((byte)1); w.Write(0u);
                Tgis(w, (0x01661233, 0, 5), (0x00B2D882, 0, 6));
            });
            VPXYParser parser = new VPXYParser(new MemoryStream(vpxy));
            Assert.Equal(("VPXY", 4u, 2), (parser.VPXY_STRING, parser.Version, parser.TGIBlockCount()));
            Assert.Equal(6ul, parser.TGIBlockList[1].I64);
            parser.UpdateTGIBlockAtIndex(0, "1", "2", "3");
            Assert.Equal(Rewritten, At(parser.DataStream, (uint)parser.TGIBlockList[0].TGIIndex, 16));

            // Overwriting the tag's first byte: the parser still reports the tag it read, but
            // reads no TGI blocks.
            vpxy[44] = (byte)'X';
            VPXYParser other = new VPXYParser(new MemoryStream(vpxy));
            Assert.Equal(("XPXY", 0), (other.VPXY_STRING, other.TGIBlockCount()));
        }

        [Fact]
        public void OBJD_reads_and_edits_its_catalog_fields()
        {
            // A FunctionSubFlags value for which the test expects ObjectNeedsSpecialHandling to be
            // true.
            const ulong beds = 0x040000000000;
            // Arguments give name GUID, description GUID, price, build flags, function flags and
            // sub-flags in the order asserted below, then the TGI entries.
            byte[] objd = CatalogTests.CatalogBytes(0x1122334455667788, 0x99AABBCCDDEEFF00, 42.5f, 8, 2048, beds, 1, (0x01661233, 0, 5), (0x02DC343F, 7, 6));
            // The second argument is the same type ID the other test files use for OBJD.
            OBJDParser parser = new OBJDParser(new MemoryStream(objd), 0x319E4F1D);
            Assert.Equal((2, 6ul), (parser.TGIBlockCount(), parser.TGIBlocksList[1].I64));
            Assert.Equal((0x1122334455667788ul, 0x99AABBCCDDEEFF00ul, 42.5f), (parser.NameGUID, parser.DescGUID, parser.Price));
            Assert.Equal((8u, 2048u, beds), (parser.BuildFlags, parser.FunctionFlags, parser.FunctionSubFlags));
            Assert.True(parser.ObjectNeedsSpecialHandling);

            parser.RoomSubFlags = 0x0200000000000000;
            parser.Price = 50f;
            parser.CatalogName = "Chair";
            parser.CatalogDesc = "A soft chair";
            parser.NameGUID = 0xABCDEF;
            Assert.Equal((0x0200000000000000ul, 50f, 0xABCDEFul), (parser.RoomSubFlags, parser.Price, parser.NameGUID));
            // CatalogName stores the name behind the CatalogObjects/Name: prefix, and
            // ObjectID_Name gets the bare name.
            Assert.Equal(("CatalogObjects/Name:Chair", "Chair"), (parser.CatalogName, parser.ObjectID_Name));
            // AsBytes is parsed again with the catalog library to show the edits reached the
            // bytes.
            ObjectCatalogResource saved = new ObjectCatalogResource(0, new MemoryStream(parser.AsBytes));
            Assert.Equal((50f, 0xABCDEFul), (saved.CommonBlock.Price, saved.CommonBlock.NameGUID));
            parser.UpdateTGIBlockAtIndex(0, "1", "2", "3");
            Assert.Equal(Rewritten, At(parser.DataStream, (uint)parser.TGIBlocksList[0].TGIIndex, 16));
            // A later field edit must leave the TGI block rewritten above unchanged.
            parser.Price = 60f;
            Assert.Equal(Rewritten, At(parser.DataStream, (uint)parser.TGIBlocksList[0].TGIIndex, 16));
            // Text that does not parse as a number is refused with FormatException.
            Assert.Throws<FormatException>(() => parser.UpdateTGIBlockAtIndex(0, "XYZ", "2", "3"));

            // Name and description GUIDs are both 5, so changing DescGUID must not also change
            // NameGUID.
            OBJDParser sameGuids = new OBJDParser(new MemoryStream(CatalogTests.CatalogBytes(5, 5, 1f, 0, 0, 0, 0)), 0x319E4F1D);
            sameGuids.DescGUID = 9;
            ObjectCatalogResource sameSaved = new ObjectCatalogResource(0, sameGuids.DataStream);
            Assert.Equal((5ul, 9ul), (sameSaved.CommonBlock.NameGUID, sameSaved.CommonBlock.DescGUID));
        }

        [Fact]
        public void CatalogParser_writes_a_table_for_each_language_and_reads_it_back_and_refuses_an_unnamed_one()
        {
            // A parser with no stream, filled only through its properties.
            CatalogParser catalog = new CatalogParser(null) { CatalogNameGUID = 0x11, CatalogDescriptionGUID = 0x22, CatalogName = "Chair", CatalogDescription = "A chair" };
            catalog.CreateSTBLResource();
            // One table is made per language, 23 in all.
            Assert.Equal(23, catalog.ResourceData.Count);
            // Parsing table 7 again gives back both strings and both GUIDs.
            CatalogParser back = new CatalogParser(catalog.ResourceData[7].DataStream);
            Assert.Equal(("Chair", "A chair", 0x11ul, 0x22ul), (back.CatalogName, back.CatalogDescription, back.CatalogNameGUID.Value, back.CatalogDescriptionGUID.Value));
            var french = catalog.ResourceData[7];
            Assert.Equal("STBL_FRENCH", french.LANG_ID_RESNAME);
            // The instance is the table index 7 in the top byte, below it the 64-bit hash of the
            // two GUIDs as 16-digit hex each, shifted right 8 bits.
            Assert.Equal((7ul << 56) | (Public_Shared_Data.PublicFunctions.Hash64Bit("00000000000000110000000000000022") >> 8), french.LANG_ID_INSTANCE);

            // Non-ASCII text must survive the write and read.
            CatalogParser accented = new CatalogParser(null) { CatalogNameGUID = 1, CatalogDescriptionGUID = 2, CatalogName = "Café", CatalogDescription = "Ωmega" };
            accented.CreateSTBLResource();
            CatalogParser accentedBack = new CatalogParser(accented.ResourceData[0].DataStream);
            Assert.Equal(("Café", "Ωmega"), (accentedBack.CatalogName, accentedBack.CatalogDescription));

            CatalogParser unnamed = new CatalogParser(null) { CatalogNameGUID = 0x11, CatalogDescriptionGUID = 0x22 };
            // Without a name and description, creation throws InvalidDataException.
            Assert.Throws<InvalidDataException>(() => unnamed.CreateSTBLResource());
            // The first table's stream already holds 17 bytes when the exception comes, so some
            // writing happens before the check.
            Assert.Equal(17, unnamed.ResourceData[0].DataStream.Length);
        }

        [Fact]
        public void STBL_reader_writer_adds_replaces_removes_and_reads_back()
        {
            STBLReaderWriter table = new STBLReaderWriter();
            table.AddEntry(1, "one");
            table.AddEntry(2, "two");
            // A repeated key is refused with ArgumentException; the indexer is the way to replace
            // a value.
            Assert.Throws<ArgumentException>(() => table.AddEntry(1, "again"));
            table[1] = "uno";
            Assert.True(table.RemoveEntry(2));
            Assert.True(table.ContainsValue(1, "uno"));
            // Parsing the written DataStream again must give just the remaining key and its new
            // value.
            STBLReaderWriter back = new STBLReaderWriter(table.DataStream);
            Assert.Equal(new[] { 1ul }, back.Keys.ToArray());
            Assert.Equal("uno", back[1]);
            // Three bytes are too short for a table and give no keys rather than an exception.
            Assert.Empty(new STBLReaderWriter(new MemoryStream(new byte[] { 1, 2, 3 })).Keys);
            // The other two readers only need to construct on the same stream without throwing.
            new GenericSTBLReader(table.DataStream);
            new STBLCopier(table.DataStream, 0x409);
        }

        [Fact]
        public void MODL_texture_finder_lists_texture_references_and_finds_a_single_cached_texture()
        {
            string game = Fixtures.NewFolder();
            // The folder layout under GamePath where the finder is expected to look for
            // FullBuild2.package.
            string packages = Path.Combine(game, "GameData", "Shared", "Packages");
            Directory.CreateDirectory(packages);
            // The package holds an OBJD and the resource at instance 0x77 that the first reference
            // below points to.
            Make(Path.Combine(packages, "FullBuild2.package"), new Res(0x319E4F1D, 0, 1, new byte[] { 1 }), new Res(0x00B2D882, 0, 0x77, new byte[] { 0xDD, 0x53 }));
            Public_Shared_Data.GamePath = game;
            // A single cache entry saying instance 0x77 of that type sits at index 1 in
            // FullBuild2.package.
            CacheSystem.DataCache = new List<CacheSystem._CacheType> { new CacheSystem._CacheType {
                Cached_FilePath = game + "\\GameData\\Shared\\Packages", Cached_FileName = "FullBuild2.package", Cached_ResourceIndex = 1,
                Cached_ResourceType = 0x00B2D882, Cached_ResourceInstance = 0x77, Cached_ResourceCompressed = 0xFFFF, Cached_ResourceUnknown2 = 1 } };
            // A leading uint, then two references of instance, type and group, 16 bytes each, so
            // they start at offsets 4 and 20.
            MemoryStream modl = new MemoryStream(Bytes(w => { w.Write(0u); w.Write(0x77ul); w.Write(0x00B2D882u); w.Write(0u); w.Write(0x88ul); w.Write(0x00B2D882u); w.Write(0u); }));
            MODL_TextureFinder finder = new MODL_TextureFinder(modl, null, "FullBuild2.package");
            Assert.Equal(new[] { 4u, 20u }, finder.TextureResourceData.Select(t => t.Offset));
            Assert.Equal(new byte[] { 0xDD, 0x53 }, finder.TextureResourceData[0].TextureStream.ToArray());
            // Instance 0x88 has neither a cache entry nor a resource, so its stream is null.
            Assert.Null(finder.TextureResourceData[1].TextureStream);
            // Writes the new 8-byte instance in place at offset 20.
            finder.UpdateTextureEntryInstance(20, 0x99);
            Assert.Equal(BitConverter.GetBytes(0x99ul), At(finder.DataStream, 20, 8));
        }

        [Fact]
        public void RData_turns_a_text_grid_into_bytes()
        {
            MemoryStream output = new MemoryStream();
            // Both the stream form and the by-ref array form are checked; with a leading tab the
            // array form starts with CRLF and five spaces.
            RDataParser.RDataOutput("= 000 ", output);
            Assert.Equal(" = _", Encoding.ASCII.GetString(output.ToArray()));
            byte[] array = new byte[0];
            RDataParser.RDataOutput("\t = 000", ref array);
            Assert.Equal("\r\n     = _", Encoding.ASCII.GetString(array));
        }

        [Fact]
        public void Custom_recipe_runs_through_a_well_formed_recipe_and_stops_at_a_short_one()
        {
            // Fifty-four zero bytes are read through and yield no entries; one byte fewer runs out
            // with EndOfStreamException.
            Assert.Empty(new CustomParser().Convert3ByteRecipeTo11ByteRecipe(new MemoryStream(new byte[54])));
            Assert.Throws<EndOfStreamException>(() => new CustomParser().Convert3ByteRecipeTo11ByteRecipe(new MemoryStream(new byte[53])));
        }
    }
}
