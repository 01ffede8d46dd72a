/*
 * Wraps the s3pi package library for a tool that reads and edits package resources keyed by type,
 * group and instance. Searcher works on a package and resource list held in Internal_Shared_Data,
 * which every Searcher shares. It copies index-entry fields and resource bytes into
 * ResourceEntryType values, writes replacement bytes back, and reads or updates names through the
 * package's name-map resource. Cloner builds a new package in static fields, adds resources and
 * name-map entries, and saves to its filename when disposed. The DataTypes classes hold
 * type/group/instance triples with readable type names from the s3pi extension list, and the
 * Assemblies classes each hold a ScriptInfo.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Reflection;
using s3pi.Interfaces;
using s3pi.Package;
using s3pi.WrapperDealer;
using s3pi.DefaultResource;

namespace S3PIWrapper.Resource
{
    public class Searcher
    {
        /// <summary>
        /// The first filename given to any Searcher sticks, because an existing shared Filename is
        /// left alone. The resource list is loaded only while the shared list is still null, so
        /// later instances reuse the package already open. A path that does not exist loads
        /// nothing.
        /// </summary>
        public Searcher(String Package_FileName)
        {
            if (File.Exists(Package_FileName))
            {
                if (Internal_Shared_Data.Filename == null) Internal_Shared_Data.Filename = Package_FileName;
                if (Internal_Shared_Data.resourceList == null) Internal_Shared_Data.GetResources();
            }
            else if (Internal_Shared_Data.Filename == null)
                Internal_Shared_Data.Filename = null;
        }
        /// <summary>
        /// Saves the shared package before closing it, then clears the shared filename field and
        /// resource list, so the next Searcher built on an existing file reloads the list.
        /// </summary>
        public void Dispose()
        {
            Internal_Shared_Data.CurrentPackage.SavePackage();
            Package.ClosePackage(0, Internal_Shared_Data.CurrentPackage);
            Internal_Shared_Data.filename = null;
            Internal_Shared_Data.resourceList = null;
        }
        /// <summary>
        /// Requires the shared resource list to have been loaded by the constructor; until then the
        /// list is null.
        /// </summary>
        public Int32 GetResourceCount()
        {
            return Internal_Shared_Data.resourceList.Count;
        }
        /// <summary>
        /// Upserts by exact type, group and instance. A missing key gets a new TGI block; an
        /// existing entry is deleted and re-added with the old entry as the key, keeping the key
        /// while replacing the bytes. The caller's stream contents are copied into a new
        /// MemoryStream, so later changes to that stream don't reach the package. The shared
        /// resource list is reloaded afterwards so indices reflect the change, and any exception
        /// returns false.
        /// </summary>
        public Boolean AddResource(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ReplacementResource)
        {
            IResourceIndexEntry riResult, riIndex;
            IResourceKey result;
            try
            {
                // The field names and the typed values are parallel arrays and must stay in the
                // same order.
                riIndex = Internal_Shared_Data.CurrentPackage.Find(new string[] { "ResourceType", "ResourceGroup", "Instance" }, new TypedValue[] { new TypedValue(typeof(UInt32), ReplacementResource.ResourceType), new TypedValue(typeof(UInt32), ReplacementResource.ResourceGroup), new TypedValue(typeof(UInt64), ReplacementResource.ResourceInstance) });
                riResult = riIndex;
                if (riIndex == null)
                {
                    result = new AResource.TGIBlock(0, null, ReplacementResource.ResourceType, ReplacementResource.ResourceGroup, ReplacementResource.ResourceInstance);
                    riResult = Internal_Shared_Data.CurrentPackage.AddResource(result, new MemoryStream(ReplacementResource.DataStream.ToArray()), false);
                    riResult.Compressed = ReplacementResource.ResourceCompressed;
                }
                else
                {
                    // Removal happens before the add so the package ends up holding one entry for
                    // the key.
                    Internal_Shared_Data.CurrentPackage.DeleteResource(riIndex);
                    riResult = Internal_Shared_Data.CurrentPackage.AddResource(riResult, new MemoryStream(ReplacementResource.DataStream.ToArray()), false);
                    riResult.Compressed = ReplacementResource.ResourceCompressed;
                }
                Internal_Shared_Data.GetResources();
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Works like the existing-key branch of AddResource, but the key must already exist, and
        /// the shared resource list is not reloaded here, unlike AddResource. Any exception yields
        /// false.
        /// </summary>
        public Boolean ReplaceResourceStream(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ReplacementResource)
        {
            IResourceIndexEntry riResult, riIndex;
            try
            {
                riIndex = Internal_Shared_Data.CurrentPackage.Find(new string[] { "ResourceType", "ResourceGroup", "Instance" }, new TypedValue[] { new TypedValue(typeof(UInt32), ReplacementResource.ResourceType), new TypedValue(typeof(UInt32), ReplacementResource.ResourceGroup), new TypedValue(typeof(UInt64), ReplacementResource.ResourceInstance) });
                riResult = riIndex;
                Internal_Shared_Data.CurrentPackage.DeleteResource(riIndex);
                riResult = Internal_Shared_Data.CurrentPackage.AddResource(riResult, new MemoryStream(ReplacementResource.DataStream.ToArray()), false);
                riResult.Compressed = ReplacementResource.ResourceCompressed;
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Fetches the entry's bytes through ExtractResource and copies them into a fresh
        /// MemoryStream owned by the entry, so the entry's data is independent of the extracted
        /// stream.
        /// </summary>
        private void GetResourceStream(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            Stream DataStream = Internal_Shared_Data.ExtractResource(ref ResourceEntryIndex, true);
            ResourceEntryIndex.DataStream = new MemoryStream((DataStream as MemoryStream).ToArray());
        }

        /// <summary>
        /// Fills every field of the entry from the shared list at ResourceIndex, which must lie
        /// between 0 and GetResourceCount() - 1. The key fields are copied before the name lookup
        /// because GetResourceName keys on ResourceInstance.
        /// </summary>
        public void GetResource(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            ResourceEntryIndex.ResourceType = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].ResourceType;
            ResourceEntryIndex.ResourceGroup = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].ResourceGroup;
            ResourceEntryIndex.ResourceInstance = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Instance;
            ResourceEntryIndex.ResourceCompressed = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Compressed;
            ResourceEntryIndex.ResourceUnknown2 = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Unknown2;
            GetResourceName(ref ResourceEntryIndex);
            UpdateExtraPackageInfo(ref ResourceEntryIndex);
            GetResourceStream(ref ResourceEntryIndex);
        }
        /// <summary>
        /// Builds one fully loaded entry per index, bytes included, so memory grows with the total
        /// size of the package's resources. Each name lookup re-reads the name map, and an empty
        /// resource list gives an empty list.
        /// </summary>
        public List<S3PIWrapper.Public_Shared_Data.ResourceEntryType> GetResourcesAsList()
        {
            List<S3PIWrapper.Public_Shared_Data.ResourceEntryType> ResList = new List<Public_Shared_Data.ResourceEntryType>();
            for (Int32 ResIndex = 0; ResIndex < Internal_Shared_Data.resourceList.Count; ResIndex++)
            {
                Public_Shared_Data.ResourceEntryType ResEntryIndex = new Public_Shared_Data.ResourceEntryType();
                ResEntryIndex.ResourceIndex = ResIndex;
                ResEntryIndex.ResourceType = Internal_Shared_Data.resourceList[ResEntryIndex.ResourceIndex].ResourceType;
                ResEntryIndex.ResourceGroup = Internal_Shared_Data.resourceList[ResEntryIndex.ResourceIndex].ResourceGroup;
                ResEntryIndex.ResourceInstance = Internal_Shared_Data.resourceList[ResEntryIndex.ResourceIndex].Instance;
                ResEntryIndex.ResourceCompressed = Internal_Shared_Data.resourceList[ResEntryIndex.ResourceIndex].Compressed;
                ResEntryIndex.ResourceUnknown2 = Internal_Shared_Data.resourceList[ResEntryIndex.ResourceIndex].Unknown2;
                GetResourceStream(ref ResEntryIndex);
                UpdateExtraPackageInfo(ref ResEntryIndex);
                GetResourceName(ref ResEntryIndex);
                ResList.Add(ResEntryIndex);
            }
            return ResList;
        }
        /// <summary>
        /// Ensures a name-map resource exists, adding an empty one under group 0 and instance 0 if
        /// none is found, then writes the parsed map back with ReplaceResource.
        /// </summary>
        public void CreateNameMap()
        {
            IPackage pkg = Internal_Shared_Data.CurrentPackage;
            // The name map is found by type alone, so an entry of that type is used whatever its
            // group or instance.
            IResourceIndexEntry nameMapEntry = pkg.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), (uint)0x0166038C) });
            if (nameMapEntry == null)
            {
                AResource.TGIBlock block = new AResource.TGIBlock(0, null, 0x0166038C, 0x0, 0);
                nameMapEntry = Internal_Shared_Data.CurrentPackage.AddResource(block, null, false);
            }
            if (nameMapEntry == null) return;
            IDictionary<ulong, string> names = WrapperDealer.GetResource(0, Internal_Shared_Data.CurrentPackage, nameMapEntry, false) as IDictionary<ulong, string>;
            if (names == null) return;
            Internal_Shared_Data.CurrentPackage.ReplaceResource(nameMapEntry, (IResource)names);
        }
        /// <summary>
        /// Reading a name can change the package: if no name map exists, an empty one is added
        /// first. An instance with no name gets an empty string; if the map can't be obtained as a
        /// dictionary, ResourceName is left as it was.
        /// </summary>
        public void GetResourceName(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            IPackage pkg = Internal_Shared_Data.CurrentPackage;
            IResourceIndexEntry nameMapEntry = pkg.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), (uint)0x0166038C) });
            if (nameMapEntry == null)
            {
                AResource.TGIBlock block = new AResource.TGIBlock(0, null, 0x0166038C, 0x0, 0);
                nameMapEntry = Internal_Shared_Data.CurrentPackage.AddResource(block, null, false);
            }
            if (nameMapEntry == null) return;
            IDictionary<ulong, string> names = WrapperDealer.GetResource(0, Internal_Shared_Data.CurrentPackage, nameMapEntry, false) as IDictionary<ulong, string>;
            if (names == null) return;
            ResourceEntryIndex.ResourceName = (names.ContainsKey(ResourceEntryIndex.ResourceInstance)) ? names[ResourceEntryIndex.ResourceInstance] : "";
        }
        /// <summary>
        /// Inserts or overwrites the name for ResourceInstance, then replaces the map resource so
        /// the change is stored in the package. Because names are keyed by instance only, two
        /// resources sharing an instance share one name.
        /// </summary>
        public void SetResourceName(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            IPackage pkg = Internal_Shared_Data.CurrentPackage;
            IResourceIndexEntry nameMapEntry = pkg.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), (uint)0x0166038C) });
            if (nameMapEntry == null)
            {
                AResource.TGIBlock block = new AResource.TGIBlock(0, null, 0x0166038C, 0x0, 0);
                nameMapEntry = Internal_Shared_Data.CurrentPackage.AddResource(block, null, false);
            }
            if (nameMapEntry == null) return;
            IDictionary<ulong, string> names = WrapperDealer.GetResource(0, Internal_Shared_Data.CurrentPackage, nameMapEntry, false) as IDictionary<ulong, string>;
            if (names == null) return;
            if (names.ContainsKey(ResourceEntryIndex.ResourceInstance))
            {
                names[ResourceEntryIndex.ResourceInstance] = ResourceEntryIndex.ResourceName;
            }
            else
            {
                names.Add(ResourceEntryIndex.ResourceInstance, ResourceEntryIndex.ResourceName);
            }
            Internal_Shared_Data.CurrentPackage.ReplaceResource(nameMapEntry, (IResource)names);
        }
        /// <summary>
        /// Copies the chunk offset and both sizes from the shared entry at ResourceIndex, which
        /// must be in range.
        /// </summary>
        public void UpdateExtraPackageInfo(ref S3PIWrapper.Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {
            ResourceEntryIndex.Chunkoffset = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Chunkoffset;
            ResourceEntryIndex.Memsize = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Memsize;
            ResourceEntryIndex.Filesize = Internal_Shared_Data.resourceList[ResourceEntryIndex.ResourceIndex].Filesize;
        }

        /// <summary>
        /// Walks the shared list, reading each entry's name and matching it against the name
        /// already set in ResourceEntryIndex. On a match the caller's value is replaced and its
        /// ResourceIndex set, but stream and size fields are not loaded. When nothing matches, the
        /// argument comes back unchanged.
        /// </summary>
        public void FindResInstance(ref Public_Shared_Data.ResourceEntryType ResourceEntryIndex)
        {

            for (int ResIndex = 0; ResIndex < Internal_Shared_Data.resourceList.Count; ResIndex++)
            {
                // Pumps pending window messages on each step so the UI keeps responding during a
                // long scan.
                Application.DoEvents();
                IResourceIndexEntry RIE = Internal_Shared_Data.resourceList[ResIndex];
                Public_Shared_Data.ResourceEntryType ResEntryIndex = new Public_Shared_Data.ResourceEntryType();
                ResEntryIndex.ResourceType = RIE.ResourceType;
                ResEntryIndex.ResourceGroup = RIE.ResourceGroup;
                ResEntryIndex.ResourceCompressed = RIE.Compressed;
                ResEntryIndex.ResourceUnknown2 = RIE.Unknown2;
                ResEntryIndex.ResourceInstance = RIE.Instance;
                GetResourceName(ref ResEntryIndex);
                // Case-insensitive substring match; the first matching entry is shown and handed
                // back to the caller.
                if (ResEntryIndex.ResourceName.ToLower().Contains(ResourceEntryIndex.ResourceName.ToLower()))
                {
                    MessageBox.Show("Found: " + ResEntryIndex.ResourceName);
                    ResEntryIndex.ResourceIndex = ResIndex;
                    ResourceEntryIndex = ResEntryIndex;
                    return;
                }
            }
        }
    }
}

namespace S3PIWrapper.DataTypes
{
    /// <summary>
    /// Read-only name/value pair: values are set only by a constructor, and the parameterless one
    /// leaves both at their type's default.
    /// </summary>
    public class GenericLinkedType<NAME, VALUE> : IGenericLinkedType<NAME, VALUE>
    {
        NAME m_Name;
        VALUE m_Value;

        public GenericLinkedType()
        {
            m_Name = default(NAME);
            m_Value = default(VALUE);
        }

        public GenericLinkedType(NAME Name, VALUE Value)
        {
            m_Name = Name;
            m_Value = Value;
        }

        public NAME Name
        {
            get { return m_Name; }
        }

        public VALUE Value
        {
            get { return m_Value; }
        }
    }

    /// <summary>
    /// Pairs a type/group/instance key with a name/value pair; both stay null after the
    /// parameterless constructor.
    /// </summary>
    public class GenericTGI<NAME, VALUE> : IGenericTGI<NAME, VALUE>
    {
        IGenericTGI<UInt32, UInt32, UInt64> m_TGI;
        GenericLinkedType<NAME, VALUE> m_LinkedValue;
        public GenericTGI()
        {
            m_TGI = null;
            m_LinkedValue = null;
        }

        public GenericTGI(IGenericTGI<UInt32, UInt32, UInt64> TGI, GenericLinkedType<NAME, VALUE> TLinkedValue)
        {
            m_TGI = TGI;
            m_LinkedValue = TLinkedValue;
        }

        public IGenericTGI<UInt32, UInt32, UInt64> TGI
        {
            get { return m_TGI; }
        }

        public GenericLinkedType<NAME, VALUE> LinkedValue
        {
            get { return m_LinkedValue; }
        }
    }

    /// <summary>
    /// Base for a type/group/instance triple. The parameterless constructor builds each part with
    /// new(), which gives zero for numeric types. The setters are internal, so only this assembly
    /// can change a key after construction.
    /// </summary>
    public abstract class IGenericTGI<T, G, I> : IGenericTGIValue<T, G, I>
        where T : new()
        where G : new()
        where I : new()
    {
        T m_Type; G m_Group; I m_Instance;

        public IGenericTGI()
        {
            m_Type = new T();
            m_Group = new G();
            m_Instance = new I();
        }
        public IGenericTGI(T Type, G Group, I Instance)
        {
            m_Type = Type;
            m_Group = Group;
            m_Instance = Instance;
        }

        public T Type
        {
            get { return m_Type; }
            internal set { m_Type = value; }
        }
        public G Group
        {
            get { return m_Group; }
            internal set { m_Group = value; }
        }
        public I Instance
        {
            get { return m_Instance; }
            internal set { m_Instance = value; }
        }
        /// <summary>
        /// Looks up the type in the s3pi extension list under "0x" plus eight upper-case hex
        /// digits, so a Type of 0x1A becomes "0x0000001A". Unknown types fall back to the "*"
        /// entry, and the first item of the matched list is the name. When Extensions.txt is not
        /// beside the s3pi Extensions assembly, the result is an empty string. Other errors, such
        /// as a Type that Convert.ToUInt32 can't handle, are rethrown.
        /// </summary>
        public String TypeName
        {
            get
            {
                try
                {
                    string ResTypeNameLocation = Path.GetDirectoryName(typeof(s3pi.Extensions.ExtList).Assembly.Location);
                    if (!File.Exists(Path.Combine(ResTypeNameLocation, "Extensions.txt"))) throw new FileNotFoundException(Path.Combine(ResTypeNameLocation, "Extensions.txt"));
                    List<string> ResourceTypeInfo = new List<string>();
                    if (s3pi.Extensions.ExtList.Ext.ContainsKey("0x" + Convert.ToUInt32(Type).ToString("X8")))
                    { ResourceTypeInfo = s3pi.Extensions.ExtList.Ext["0x" + Convert.ToUInt32(Type).ToString("X8")]; }
                    else
                    { ResourceTypeInfo = s3pi.Extensions.ExtList.Ext["*"]; }
                    if (ResourceTypeInfo.Count > 0) return ResourceTypeInfo[0];
                    else return "";
                }
                catch (FileNotFoundException)
                {
                    return "";
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }
        /// <summary>
        /// Same lookup as TypeName, but it returns the second item of the list, or an empty string
        /// when the list has fewer than two items.
        /// </summary>
        public String TypeExt
        {
            get
            {
                try
                {
                    string ResTypeNameLocation = Path.GetDirectoryName(typeof(s3pi.Extensions.ExtList).Assembly.Location);
                    if (!File.Exists(Path.Combine(ResTypeNameLocation, "Extensions.txt"))) throw new FileNotFoundException(Path.Combine(ResTypeNameLocation, "Extensions.txt"));
                    List<string> ResourceTypeInfo = new List<string>();
                    if (s3pi.Extensions.ExtList.Ext.ContainsKey("0x" + Convert.ToUInt32(Type).ToString("X8")))
                    { ResourceTypeInfo = s3pi.Extensions.ExtList.Ext["0x" + Convert.ToUInt32(Type).ToString("X8")]; }
                    else
                    { ResourceTypeInfo = s3pi.Extensions.ExtList.Ext["*"]; }
                    if (ResourceTypeInfo.Count > 1) return ResourceTypeInfo[1];
                    else return "";
                }
                catch (FileNotFoundException)
                {
                    return "";
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }

        /// <summary>
        /// With TypeName "X", Type 0x1A, Group 0 and Instance 5, this gives
        /// "{X-0x0000001A-0x00000000-0x0000000000000005}". It calls TypeName, so it reads the
        /// extension list on every call.
        /// </summary>
        public override string ToString()
        {
            return "{" + TypeName
                + "-0x" + Convert.ToUInt32(Type).ToString("X8")
                + "-0x" + Convert.ToUInt32(Group).ToString("X8")
                + "-0x" + Convert.ToUInt64(Instance).ToString("X16") + "}";
        }
    }
    /// <summary>
    /// Generic
    /// </summary>
    public class GenericTGI : IGenericTGI<UInt32, UInt32, UInt64>
    {
        /// <summary>
        /// Concrete UInt32/UInt32/UInt64 key; the parameterless form sets all three parts to zero.
        /// </summary>
        public GenericTGI() : base() { }
        public GenericTGI(UInt32 Type, UInt32 Group, UInt64 Instance) : base(Type, Group, Instance) { }

        public override string ToString()
        {
            return base.ToString();
        }
    }
    /// <summary>
    /// NameMap TGI 0x0166038C
    /// </summary>
    public class nmapTGI : IGenericTGI<uint, uint, ulong>
    {
        /// <summary>
        /// Type and group are fixed, so one nmapTGI differs from another only by instance.
        /// </summary>
        private static uint type = 0x0166038C;
        private static uint group = 0x00000000;

        public nmapTGI(UInt64 Instance) : base(type, group, Instance) { }

        public override string ToString()
        {
            return base.ToString();
        }
    }
}

namespace S3PIWrapper.ObjectCloner
{
    /// <summary>
    /// Builds a new package and saves it to a file. Its state is static, so every Cloner shares one
    /// package and one filename. Constructing another Cloner replaces both, and disposing any
    /// instance saves the current package to the current filename.
    /// </summary>
    public class Cloner : IDisposable
    {

        #region Private
        /// <summary>
        /// Guards Dispose so each instance saves the package at most once.
        /// </summary>
        private bool isDisposed = false;
        #endregion

        #region Internal Vars

        internal static IPackage CurrentPackage;
        internal static IList<IResourceIndexEntry> resourceList;
        internal static String PackageFilename;
        #endregion
        #region structures

        /// <summary>
        /// Carries one resource to add: its key parts, the flags copied onto the index entry, the
        /// bytes, the name for the name map, and ResourceAdded, which AddResource sets to report
        /// success.
        /// </summary>
        public struct ResourceViewer
        {
            public UInt32 ResType;
            public UInt32 ResGroup;
            public UInt64 ResInstance;
            public UInt16 ResCompressed;
            public UInt16 ResUnknown2;
            public MemoryStream ResStream;
            public String ResName;
            public Boolean ResourceAdded;
        }

        #endregion

        #region IDisposable Creation
        /// <summary>
        /// A null or empty filename shows an error box and creates no package, leaving any earlier
        /// shared package and filename in place.
        /// </summary>
        public Cloner(String FileName)
        {
            if (FileName != "" && FileName != null)
            {
                PackageFilename = FileName;
                CreateNewPackage();
            }
            else
            {
                MessageBox.Show("I must have a non-empty and non-null filename.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// The finalizer passes false, so a Cloner that is never disposed is never saved.
        /// </summary>
        ~Cloner()
        {
            Dispose(false);
        }
        /// <summary>
        /// Only an explicit Dispose saves. The flag is set before saving, so a second call does
        /// nothing even if the first save threw.
        /// </summary>
        protected virtual void Dispose(bool disposedStatus)
        {
            if (!isDisposed)
            {
                isDisposed = true;
                if (disposedStatus)
                    SavePackage();
            }
        }
        #endregion
        #region Create Resource
        internal void CreateNewPackage()
        {
            CurrentPackage = Package.NewPackage(0);
        }
        /// <summary>
        /// SaveAs writes to PackageFilename; a missing package or filename shows an error box
        /// instead of throwing.
        /// </summary>
        internal void SavePackage()
        {
            if (CurrentPackage != null)
            {
                if (PackageFilename != "" && PackageFilename != null)
                {
                    CurrentPackage.SaveAs(PackageFilename);
                }
                else
                {
                    MessageBox.Show("I have not been given a filename to save.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                MessageBox.Show("Package File has not been created.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion
        #region Add Resource
        /// <summary>
        /// Adds the stream as a resource, replacing any entry with the same type, group and
        /// instance, sets its compression and Unknown2 fields, and records the name in the name
        /// map. ResourceAdded starts false and becomes true only after all steps succeed. A null or
        /// empty stream or a missing package shows an error box, and exceptions are written to the
        /// console and leave it false.
        /// </summary>
        public void AddResource(ref ResourceViewer LocalResourceViewer)
        {
            LocalResourceViewer.ResourceAdded = false;
            try
            {
                if (LocalResourceViewer.ResStream != null && LocalResourceViewer.ResStream.Length != 0)
                {
                    if (CurrentPackage != null)
                    {
                        // GetType() on these fields gives UInt32, UInt32 and UInt64, the same
                        // typed values Searcher uses for its lookups.
                        IResourceIndexEntry riResult, riIndex = CurrentPackage.Find(new string[] { "ResourceType", "ResourceGroup", "Instance" }, new TypedValue[] { new TypedValue(LocalResourceViewer.ResType.GetType(), LocalResourceViewer.ResType), new TypedValue(LocalResourceViewer.ResGroup.GetType(), LocalResourceViewer.ResGroup), new TypedValue(LocalResourceViewer.ResInstance.GetType(), LocalResourceViewer.ResInstance) });
                        if (riIndex != null) CurrentPackage.DeleteResource(riIndex);

                        // Because a fresh key is built after the delete, the new entry takes the
                        // viewer's values rather than the old entry's.
                        IResourceKey result = new AResource.TGIBlock(0, null, LocalResourceViewer.ResType, LocalResourceViewer.ResGroup, LocalResourceViewer.ResInstance);
                        riResult = CurrentPackage.AddResource(result, LocalResourceViewer.ResStream, true);
                        riResult.Compressed = LocalResourceViewer.ResCompressed;
                        riResult.Unknown2 = LocalResourceViewer.ResUnknown2;
                        // Runs after the add, so a failure here leaves the resource in the package
                        // while ResourceAdded stays false.
                        UpdateNameMap(ref LocalResourceViewer);
                        LocalResourceViewer.ResourceAdded = true;
                    }
                    else
                    {
                        LocalResourceViewer.ResourceAdded = false;
                        MessageBox.Show("Cannot add resource to a null Package File", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                }
                else
                {
                    LocalResourceViewer.ResourceAdded = false;
                    MessageBox.Show("Stream, cannot be null or empty.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
            }

        }
        #endregion
        #region Other Sub-Resources
        /// <summary>
        /// Same upsert as Searcher.SetResourceName, on the Cloner's package: it creates an empty
        /// name map if none exists, sets the name for ResInstance, and stores the map with
        /// ReplaceResource.
        /// </summary>
        public void UpdateNameMap(ref ResourceViewer LocalResourceViewer)
        {
            IPackage pkg = CurrentPackage;
            IResourceIndexEntry nameMapEntry = pkg.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), (uint)0x0166038C) });
            if (nameMapEntry == null)
            {
                AResource.TGIBlock block = new AResource.TGIBlock(0, null, 0x0166038C, 0x0, 0);
                nameMapEntry = CurrentPackage.AddResource(block, null, false);
            }
            if (nameMapEntry == null) return;
            IDictionary<ulong, string> names = WrapperDealer.GetResource(0, CurrentPackage, nameMapEntry, false) as IDictionary<ulong, string>;
            if (names == null) return;
            if (names.ContainsKey(LocalResourceViewer.ResInstance))
            {
                names[LocalResourceViewer.ResInstance] = LocalResourceViewer.ResName;
            }
            else
            {
                names.Add(LocalResourceViewer.ResInstance, LocalResourceViewer.ResName);
            }
            CurrentPackage.ReplaceResource(nameMapEntry, (IResource)names);
        }
        #endregion

        #region Get Catalog Resource Data
        /// <summary>
        /// Parses the stream as an object catalog resource and copies only the price from its
        /// common block into the caller's data.
        /// </summary>
        public void GetCatalogDataFromStream(Stream DataStream, ref S3PIWrapper.Catalog.Browser.CatalogObjectData MyCatalogObjectData)
        {
            CatalogResource.CatalogResourceHandler Croh = new CatalogResource.CatalogResourceHandler();
            CatalogResource.ObjectCatalogResource CatalogResource = new CatalogResource.ObjectCatalogResource(0, DataStream);

            MyCatalogObjectData.ObjectData.CatalogPrice = CatalogResource.CommonBlock.Price;
        }
        /// <summary>
        /// Parses the stream, overwrites the price in its common block with the caller's value, and
        /// returns the whole resource serialized as a byte array for the caller to store.
        /// </summary>
        public Byte[] UpdateCatalogDataFromStream(Stream DataStream, ref S3PIWrapper.Catalog.Browser.CatalogObjectData MyCatalogObjectData)
        {
            CatalogResource.ObjectCatalogResource CatalogResource = new CatalogResource.ObjectCatalogResource(0, DataStream);

            CatalogResource.CommonBlock.Price = MyCatalogObjectData.ObjectData.CatalogPrice;
            return CatalogResource.AsBytes;
        }
        #endregion
    }
}

namespace S3PIWrapper.Assemblies
{
    /// <summary>
    /// Holds one ScriptInfo; the parameterless constructor supplies a new one, and only this
    /// assembly can replace it.
    /// </summary>
    public class ScriptTGIInfo : IScriptTGIInfo
    {
        ScriptInfo m_ScriptInfo;

        public ScriptTGIInfo()
        {
            ScriptInfo = new ScriptInfo();
        }

        public ScriptTGIInfo(ScriptInfo ScriptInfo)
        {
            this.ScriptInfo = ScriptInfo;
        }

        public ScriptInfo ScriptInfo
        {
            get { return m_ScriptInfo; }
            internal set { m_ScriptInfo = value; }
        }
    }
    /// <summary>
    /// Same shape as ScriptTGIInfo: one ScriptInfo, created fresh by default and settable only
    /// inside this assembly.
    /// </summary>
    public class AssemblyData : IAssemblyData
    {
        ScriptInfo m_ScriptInfo;

        public AssemblyData()
        {
            m_ScriptInfo = new ScriptInfo();
        }

        public AssemblyData(ScriptInfo ScriptInfo)
        {
            m_ScriptInfo = ScriptInfo;
        }

        public ScriptInfo ScriptInfo
        {
            get { return m_ScriptInfo; }
            internal set { m_ScriptInfo = value; }
        }
    }
}
