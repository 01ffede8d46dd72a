/*
 * Checks AssemblyManager and ScriptInfo on packages built on disk for each test. ScriptResourceOf
 * serialises a dll through the ScriptResource wrapper, so the expected bytes are exactly what that
 * wrapper writes. One test lists and exports two scripts. The import tests open the manager with
 * an AssemblyTGI and, after disposal, read the package back with Read and NameOf.
 */
using System.IO;
using System.Linq;
using S3PIWrapper.Assemblies;
using Xunit;
using static LibraryTests.PackageFixtures;

namespace LibraryTests
{
    /// <summary>002: the script assemblies of a package, listed, exported and imported.</summary>
    public class AssemblyTests
    {
        /// <summary>
        /// Script is the type the wrapper dealer hands to ScriptResource. The OBJD entry placed
        /// beside the scripts is expected not to be listed as an assembly.
        /// </summary>
        private const uint Script = 0x073FAA07, OBJD = 0x319E4F1D;
        private static readonly string WrapperDll = typeof(AssemblyManager).Assembly.Location;
        private static readonly string StubsDll = typeof(s3pi.Interfaces.IPackage).Assembly.Location;

        /// <summary>
        /// The Assembly setter copies the whole file through the reader's base stream, so the file
        /// stays open until the assignment ends. AsBytes then yields version byte 1, the two
        /// unknown fields, the length and the dll bytes.
        /// </summary>
        private static byte[] ScriptResourceOf(string dll)
        {
            ScriptResource.ScriptResource script = new ScriptResource.ScriptResource(0, null);
            using (FileStream file = File.OpenRead(dll)) script.Assembly = new BinaryReader(file);
            return script.AsBytes;
        }

        [Fact]
        public void Lists_every_script_assembly_and_exports_one_byte_for_byte()
        {
            string folder = Fixtures.NewFolder();
            string file = Make(Path.Combine(folder, "scripts.package"), new Res(OBJD, 0, 1, new byte[] { 1 }),
                new Res(Script, 0, 0x10, ScriptResourceOf(WrapperDll)), new Res(Script, 0, 0x20, ScriptResourceOf(StubsDll)));
            // Kept beyond the manager's disposal, because the later checks and exports still work
            // on it.
            ScriptInfo wrapper;
            using (AssemblyManager manager = new AssemblyManager(false, file, true))
            {
                Assert.Equal(new[] { "S3PIWrapper", "s3pi.Stubs" }, manager.AssemblyData.Select(a => a.ScriptInfo.AssemblyInfo.Name));
                wrapper = manager.AssemblyData[0].ScriptInfo;
            }
            Assert.Equal(typeof(AssemblyManager).Assembly.GetName().Version.ToString(), wrapper.AssemblyInfo.Version);
            // Size is the file length in KiB as a double: a 51200-byte dll gives 50.0.
            Assert.Equal(new FileInfo(WrapperDll).Length / 1024.0, wrapper.AssemblyInfo.Size);
            Assert.Equal(0x10ul, wrapper.TGI.Instance);

            // The export is looked for at this string plus S3PIWrapper.dll, so the string carries
            // a trailing separator.
            string export = Path.Combine(folder, "export") + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(export);
            wrapper.ExportAssembly(export);
            Assert.True(wrapper.IsExported);
            Assert.Equal(File.ReadAllBytes(WrapperDll), File.ReadAllBytes(export + "S3PIWrapper.dll"));

            using (AssemblyManager again = new AssemblyManager(false, file, true))
            {
                // An identical file already there leaves IsExported false. Once that file is
                // replaced by other bytes of the same length, exporting writes again, so equal
                // size alone does not skip the export.
                again.AssemblyData[0].ScriptInfo.ExportAssembly(export);
                Assert.False(again.AssemblyData[0].ScriptInfo.IsExported);
                byte[] otherOfSameSize = new byte[new FileInfo(WrapperDll).Length];
                File.ReadAllBytes(StubsDll).CopyTo(otherOfSameSize, 0);
                File.WriteAllBytes(export + "S3PIWrapper.dll", otherOfSameSize);
                again.AssemblyData[0].ScriptInfo.ExportAssembly(export);
                Assert.True(again.AssemblyData[0].ScriptInfo.IsExported);
            }
            Assert.Equal(File.ReadAllBytes(WrapperDll), File.ReadAllBytes(export + "S3PIWrapper.dll"));
            // A folder that does not exist is not created; the export throws instead.
            Assert.Throws<DirectoryNotFoundException>(() => wrapper.ExportAssembly(Path.Combine(folder, "missing") + Path.DirectorySeparatorChar));
        }

        [Fact]
        public void Imports_a_dll_into_an_existing_package_with_its_name()
        {
            string file = Make(Path.Combine(Fixtures.NewFolder(), "mod.package"), new Res(OBJD, 0, 1, new byte[] { 1 }));
            using (AssemblyManager manager = new AssemblyManager(true, file, new AssemblyTGI(0, 0x99)))
            {
                ScriptInfo script = manager.AssemblyData.Single().ScriptInfo;
                script.ImportAssembly(StubsDll, "MyScript");
                Assert.True(script.IsImported);
            }
            // Read after disposal: the dll is stored at 0x99 in the form ScriptResourceOf writes,
            // and the name map gives the chosen name for that instance.
            Assert.Equal(ScriptResourceOf(StubsDll), Read(file)[(Script, 0, 0x99)]);
            Assert.Equal("MyScript", NameOf(file, 0x99));
        }

        [Fact]
        public void Imports_a_dll_into_a_new_package_and_exports_it_back()
        {
            string folder = Fixtures.NewFolder();
            string file = Path.Combine(folder, "new.package");
            // The package does not exist yet and is present afterwards. The exported file is named
            // after the assembly, s3pi.Stubs.dll, not after NewScript.
            using (AssemblyManager manager = new AssemblyManager(true, file, new AssemblyTGI(0, 0x77)))
            {
                ScriptInfo script = manager.AssemblyData.Single().ScriptInfo;
                script.ImportAssembly(StubsDll, "NewScript");
                Assert.True(script.IsImported);
                script.ExportAssembly(folder + Path.DirectorySeparatorChar);
            }
            Assert.Equal(File.ReadAllBytes(StubsDll), File.ReadAllBytes(Path.Combine(folder, "s3pi.Stubs.dll")));
            Assert.Contains((Script, 0u, 0x77ul), Read(file).Keys);
            Assert.Equal("NewScript", NameOf(file, 0x77));
        }

        [Fact]
        public void A_missing_dll_is_not_imported()
        {
            string file = Make(Path.Combine(Fixtures.NewFolder(), "mod.package"), new Res(OBJD, 0, 1, new byte[] { 1 }));
            using (AssemblyManager manager = new AssemblyManager(true, file, new AssemblyTGI(0, 0x99)))
            {
                ScriptInfo script = manager.AssemblyData.Single().ScriptInfo;
                // The path is inside a fresh empty folder, so the dll is absent: nothing is
                // imported, and nothing is written at 0x99.
                script.ImportAssembly(Path.Combine(Fixtures.NewFolder(), "none.dll"), "None");
                Assert.False(script.IsImported);
            }
            Assert.DoesNotContain((Script, 0u, 0x99ul), Read(file).Keys);
        }
    }
}
