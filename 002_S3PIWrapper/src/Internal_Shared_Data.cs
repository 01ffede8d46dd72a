/*
 * Holds the one open package, its resource list and its name map as static state shared by the
 * wrapper, and extracts resources from that package. Assigning Filename closes any open package
 * and opens the new path if the file exists; GetResources then fills resourceList from it, and
 * every lookup and extract method indexes that list, so GetResources must run after each Filename
 * change. FindInstance loads the name map itself and matches entries by name instead of by
 * instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using s3pi.Interfaces;

namespace S3PIWrapper
{
    public class Internal_Shared_Data
    {
        #region Internal Shared Data
        /// <summary>
        /// Null while no path is set or the file at Filename does not exist.
        /// </summary>
        internal static IPackage CurrentPackage = null;//This is was used when the static filename is changed
        internal static IResource nameMap = null;
        internal static NameMapResource.NameMapResource nameMapTest;
        internal static IList<IResourceIndexEntry> resourceList = null;
        internal static string filename;
        /// <summary>
        /// The early return is skipped only while the stored name is "", so passing the current
        /// name keeps the open package in every other case, null included; a changed name always
        /// clears CurrentPackage and reopens.
        /// </summary>
        internal static string Filename
        {
            set
            {
                // Don't replace if passed the same name, otherwise delete current package and change name
                if (filename != "")
                {
                    if (filename == value)
                    {
                        return;
                    }
                }

                // The old package is closed before its reference is dropped, so CurrentPackage is
                // always null at the check below.
                if (CurrentPackage != null) s3pi.Package.Package.ClosePackage(0, CurrentPackage);
                CurrentPackage = null;

                if (CurrentPackage == null)
                {
                    filename = value;

                    OnPackageFilenameChanged();
                }
            }

            get
            {
                return filename;
            }
        }

        /// <summary>
        /// A null, empty or missing path leaves CurrentPackage null without any message; callers
        /// see it only as GetResources returning false.
        /// </summary>
        internal static void OnPackageFilenameChanged()
        {
            if (Filename != null && Filename.Length > 0) // File name not empty
            {
                if (File.Exists(Filename)) // Open existing package with which was passed
                {
                    CurrentPackage = s3pi.Package.Package.OpenPackage(0, Filename, true);
                }

            }
        }

        /// <summary>
        /// Returns true only when a package is open and it yields a non-null list.
        /// </summary>
        internal static bool GetResources()
        {
            if (CurrentPackage != null)
            {
                resourceList = CurrentPackage.GetResourceList;
            }
            // If no package is open, no list is left over from an earlier one.
            else resourceList = null;

            if (resourceList == null)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Copies chunk offset, memsize and filesize of the entry at ResourceIndex into the
        /// caller's struct before asking WrapperDealer for a wrapper, passing AlwaysDefault
        /// through. A wrapper failure is shown in a MessageBox and gives null, but a null list or
        /// out-of-range index throws to the caller, because the indexing happens before the try.
        /// </summary>
        internal static Stream ExtractResource(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex, Boolean AlwaysDefault)
        {
            s3pi.DefaultResource.DefaultResourceHandler drh = new s3pi.DefaultResource.DefaultResourceHandler();

            s3pi.Extensions.TGIN tgin = (s3pi.Extensions.TGIN)(s3pi.Interfaces.AResourceKey)(resourceList[ResourceEntryIndex.ResourceIndex] as s3pi.Interfaces.AResourceIndexEntry);

            ResourceEntryIndex.Chunkoffset = resourceList[ResourceEntryIndex.ResourceIndex].Chunkoffset;
            ResourceEntryIndex.Memsize = resourceList[ResourceEntryIndex.ResourceIndex].Memsize;
            ResourceEntryIndex.Filesize = resourceList[ResourceEntryIndex.ResourceIndex].Filesize;

            s3pi.Interfaces.IResource res = null;

            try
            {
                res = s3pi.WrapperDealer.WrapperDealer.GetResource(0, CurrentPackage, resourceList[ResourceEntryIndex.ResourceIndex], AlwaysDefault);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }

            if (res != null)
            {
                return res.Stream;
            }
            else
            {
                return null;
            }
        }


        /// <summary>
        /// Works from an entry rather than an index and returns the resource itself, so callers
        /// such as GetNameMapResource can read its Stream; failures behave as in the other
        /// overload.
        /// </summary>
        internal static s3pi.Interfaces.IResource ExtractResource(IResourceIndexEntry rie, Boolean AlwaysDefault)
        {
            s3pi.DefaultResource.DefaultResourceHandler drh = new s3pi.DefaultResource.DefaultResourceHandler();

            s3pi.Extensions.TGIN tgin = (s3pi.Extensions.TGIN)(s3pi.Interfaces.AResourceKey)(rie as s3pi.Interfaces.AResourceIndexEntry);

            s3pi.Interfaces.IResource res = null;

            try
            {
                res = s3pi.WrapperDealer.WrapperDealer.GetResource(0, CurrentPackage, rie, AlwaysDefault);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
            if (res != null)
            {
                return res;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns null when the entry is not an AResourceIndexEntry; the struct is only read.
        /// </summary>
        internal static s3pi.Interfaces.AResourceIndexEntry RetrieveResourceName(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            return resourceList[ResourceEntryIndex.ResourceIndex] as s3pi.Interfaces.AResourceIndexEntry;
        }

        /// <summary>
        /// The scan does not stop at a match, so when several entries agree on all five fields the
        /// last index wins; with no match ResourceIndex keeps its previous value, which looks the
        /// same as a hit.
        /// </summary>
        internal static void FindResource(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            int i = 0;
            for (i = 0; i < resourceList.Count; i++)
            {
                s3pi.Interfaces.IResourceIndexEntry rie = resourceList[i];
                if (rie.ResourceType == ResourceEntryIndex.ResourceType &&
                    rie.ResourceGroup == ResourceEntryIndex.ResourceGroup &&
                    rie.Instance == ResourceEntryIndex.ResourceInstance &&
                    rie.Compressed == ResourceEntryIndex.ResourceCompressed &&
                    rie.Unknown2 == ResourceEntryIndex.ResourceUnknown2)
                {
                    ResourceEntryIndex.ResourceIndex = i;
                }
            }
        }

        /// <summary>
        /// This matches on the name in place of the instance. A package without a name map
        /// matches nothing.
        /// </summary>
        internal static void FindInstance(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            int i = 0;
            GetNameMapResource();

            for (i = 0; i < resourceList.Count; i++)
            {
                s3pi.Interfaces.IResourceIndexEntry rie = resourceList[i];
                if (rie.ResourceType == ResourceEntryIndex.ResourceType &&
                    rie.ResourceGroup == ResourceEntryIndex.ResourceGroup &&
                    rie.Compressed == ResourceEntryIndex.ResourceCompressed &&
                    rie.Unknown2 == ResourceEntryIndex.ResourceUnknown2 &&
                    nameMapTest != null && nameMapTest.ContainsKey(rie.Instance) &&
                    ResourceEntryIndex.ResourceName == nameMapTest[rie.Instance])
                {
                    ResourceEntryIndex.ResourceIndex = i;
                    ResourceEntryIndex.ResourceInstance = rie.Instance;

                }
            }
        }

        /// <summary>
        /// Asks the package for an entry whose ResourceType is the fixed ID, extracts it with
        /// AlwaysDefault true and parses its stream as a NameMapResource; with no package, no such
        /// entry or a failed extraction, nameMapTest stays null.
        /// </summary>
        internal static void GetNameMapResource()
        {
            s3pi.Interfaces.IPackage pkg = CurrentPackage;
            string[] fieldNames = new string[] { "ResourceType" };
            s3pi.Interfaces.TypedValue[] fieldValues = new s3pi.Interfaces.TypedValue[] { new s3pi.Interfaces.TypedValue(typeof(uint), (uint)0x0166038C) };
            // Names of an earlier package are not kept for one without a name map.
            nameMapTest = null;
            s3pi.Interfaces.IResourceIndexEntry rie = pkg == null ? null : pkg.Find(fieldNames, fieldValues);
            if (rie != null)
            {
                s3pi.Interfaces.IResource res = ExtractResource(rie, true);
                if (res != null) nameMapTest = new NameMapResource.NameMapResource(0, res.Stream);
            }
        }
        #endregion
    }
}
