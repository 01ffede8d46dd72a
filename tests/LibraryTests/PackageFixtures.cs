/*
 * Builds package files on disk from a list of resources and reads them back entry by entry, so
 * tests can check what the code under test wrote without going through it; NameOf is the one
 * helper that reads through Searcher.
 */
using System.Collections.Generic;
using System.IO;
using s3pi.Interfaces;

namespace LibraryTests
{
    /// <summary>Packages made for a test with the stand-in package library.</summary>
    internal static class PackageFixtures
    {
        /// <summary>
        /// One resource to write: type, group, instance, payload, and the Compressed value set on
        /// its index entry, 0 by default.
        /// </summary>
        internal struct Res
        {
            public uint Type, Group; public ulong Instance; public byte[] Data; public ushort Compressed;
            public Res(uint type, uint group, ulong instance, byte[] data, ushort compressed = 0)
            { Type = type; Group = group; Instance = instance; Data = data; Compressed = compressed; }
        }

        /// <summary>
        /// Writes a new package holding the resources in the given order and returns the file path,
        /// so a call can sit inside another call's arguments.
        /// </summary>
        internal static string Make(string file, params Res[] resources)
        {
            IPackage pkg = s3pi.Package.Package.NewPackage(0);
            foreach (Res r in resources)
                pkg.AddResource(new AResource.TGIBlock(0, null, r.Type, r.Group, r.Instance), new MemoryStream(r.Data), false).Compressed = r.Compressed;
            pkg.SaveAs(file);
            return file;
        }

        /// <summary>The name a package's name map gives an instance, read through Searcher.</summary>
        internal static string NameOf(string file, ulong instance)
        {
            S3PIWrapper.Resource.Searcher searcher = new S3PIWrapper.Resource.Searcher(file);
            S3PIWrapper.Public_Shared_Data.ResourceEntryType named = new S3PIWrapper.Public_Shared_Data.ResourceEntryType { ResourceInstance = instance };
            // GetResourceName fills ResourceName in place for the entry's instance.
            searcher.GetResourceName(ref named);
            searcher.Dispose();
            return named.ResourceName;
        }

        /// <summary>Every entry of a package on disk as (type, group, instance) to its bytes.</summary>
        internal static Dictionary<(uint, uint, ulong), byte[]> Read(string file)
        {
            Dictionary<(uint, uint, ulong), byte[]> entries = new Dictionary<(uint, uint, ulong), byte[]>();
            // Dictionary.Add throws on a repeated (type, group, instance), so a package holding
            // two such entries fails here rather than losing one.
            foreach (IResourceIndexEntry rie in s3pi.Package.Package.OpenPackage(0, file).GetResourceList)
                entries.Add((rie.ResourceType, rie.ResourceGroup, rie.Instance), new BinaryReader(rie.Stream).ReadBytes((int)rie.Filesize));
            return entries;
        }
    }
}
