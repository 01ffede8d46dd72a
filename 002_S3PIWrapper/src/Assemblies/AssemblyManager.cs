/*
 * Opens or creates an s3pi package and exposes the script assemblies in it as AssemblyData
 * entries, then writes imported assemblies back. A constructor takes a file path and either one
 * AssemblyTGI or a request to find all of them. When the file exists, setting Filename opens the
 * package, and FindResource or FindResources reads the matching resources into ScriptInfo objects.
 * ScriptInfo.ImportAssembly reaches ImporterCallback through an ICallBack built with that method's
 * name; the callback adds or replaces the resource, records a name in the name map and saves the
 * package. Dispose saves and closes the package it holds.
 */
using System;
using System.Collections.Generic;
using ScriptResource;
using System.IO;
using System.Windows.Forms;
using S3PIWrapper.DataTypes;

using s3pi.Interfaces;
using s3pi.Package;
using s3pi.WrapperDealer;
using Microsoft.VisualBasic;

namespace S3PIWrapper.Assemblies
{
    public class AssemblyManager : IDisposable, IAssemblyManager<List<AssemblyData>>
    {
        private bool m_FindAllAssemblies = false;

        /// <summary>
        /// Cached entry list of the open package, filled by GetResources; it stays null while no
        /// package has been opened.
        /// </summary>
        private System.Collections.Generic.IList<IResourceIndexEntry> resourceList;
        /// <summary>
        /// Every lookup, add and save works on this package. It is null until a file is opened or
        /// CreateNewPackage runs, and while it is set the Filename setter refuses to change the
        /// path.
        /// </summary>
        private IPackage CurrentPackage;
        private string filename;
        /// <summary>
        /// Holds the path given to a constructor even when no file exists there, so SavePackage can
        /// write a new package to it with SaveAs.
        /// </summary>
        private string m_RequestedFilename;

        /// <summary>
        /// The Obsolete attribute has its error flag set, so direct calls fail to compile; the
        /// method is reached through the ICallBack the first constructor builds with its name. It
        /// returns the same value it writes to ScriptInfo.IsImported.
        /// </summary>
        [System.Obsolete("ImporterCallback should not be called directrly!", true)]
        public bool ImporterCallback(ref ScriptInfo ScriptInfo, string AssemblyToImport, string ResourceName)
        {
            bool ErrorScriptInfo = false;
            bool ErrorAssemblyToImport = false;
            if (ScriptInfo == null) { ErrorScriptInfo = true; }
            // An empty or null path ends the import as failed before any file is touched.
            if (AssemblyToImport == "" || AssemblyToImport == null) { ErrorAssemblyToImport = true; }
            if (ErrorScriptInfo || ErrorAssemblyToImport) { ScriptInfo.IsImported = false; return false; }
            // With no package open, a fresh empty package is made and the resource is always
            // added, never replaced, because the new package holds nothing to find.
            if (CurrentPackage == null)
            {
                if (!CreateNewPackage())
                {
                    ScriptInfo.IsImported = false;
                    return false;
                }
                try
                {
                    // The key is the ScriptInfo's own TGI, so the imported assembly takes the
                    // group and instance the caller chose.
                    IResourceKey AssemblyTGIBlock = new s3pi.Interfaces.AResource.TGIBlock(0, null, ScriptInfo.TGI.Type, ScriptInfo.TGI.Group, ScriptInfo.TGI.Instance);

                    FileStream AssemblyStream = new FileStream(AssemblyToImport, FileMode.Open, FileAccess.Read);

                    ScriptResource.ScriptResource scriptResource = new ScriptResource.ScriptResource(0, null);
                    scriptResource.Assembly = new BinaryReader(AssemblyStream);
                    ScriptInfo.ScriptResource = scriptResource;
                    // The whole file is read into memory and parsed by AssemblyInfo, whose
                    // constructor loads it as an assembly; a file that is not a valid assembly
                    // throws here and ends in the catch as a failed import.
                    ScriptInfo.AssemblyInfo = new AssemblyInfo(scriptResource.Assembly.ReadBytes(Convert.ToInt32(scriptResource.Assembly.BaseStream.Length)));
                    AssemblyStream.Close();

                    CurrentPackage.AddResource(AssemblyTGIBlock, scriptResource.Stream, true);
                    // Records ResourceName against the instance in the name map before saving, so
                    // one SavePackage call writes both changes.
                    UpdateNameMap(new S3PIWrapper.DataTypes.nmapTGI(ScriptInfo.TGI.Instance), ResourceName);
                    // A new package has no Filename, so SavePackage writes it with SaveAs to the
                    // requested path; in read-only mode this returns false and the import counts
                    // as failed even though the resource was added in memory.
                    if (!SavePackage())
                    {
                        ScriptInfo.IsImported = false;
                        return false;
                    }
                    else
                    {
                        ScriptInfo.IsImported = true;
                        return true;
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                    ScriptInfo.IsImported = false;
                    return false;
                }
            }
            else
            {
                try
                {
                    FileStream AssemblyStream = new FileStream(AssemblyToImport, FileMode.Open, FileAccess.Read);

                    ScriptResource.ScriptResource scriptResource = new ScriptResource.ScriptResource(0, null);
                    scriptResource.Assembly = new BinaryReader(AssemblyStream);
                    ScriptInfo.ScriptResource = scriptResource;
                    ScriptInfo.AssemblyInfo = new AssemblyInfo(scriptResource.Assembly.ReadBytes(Convert.ToInt32(scriptResource.Assembly.BaseStream.Length)));
                    AssemblyStream.Close();

                    // FindResource looks up the TGI held in this manager's m_AssemblyData, not the
                    // TGI of the ScriptInfo passed in; a hit is replaced in place, otherwise a new
                    // entry is added under the passed TGI.
                    if (!FindResource())
                    {
                        IResourceKey AssemblyTGIBlock = new s3pi.Interfaces.AResource.TGIBlock(0, null, ScriptInfo.TGI.Type, ScriptInfo.TGI.Group, ScriptInfo.TGI.Instance);
                        CurrentPackage.AddResource(AssemblyTGIBlock, scriptResource.Stream, true);
                    }
                    else
                    {
                        CurrentPackage.ReplaceResource(FoundResource, scriptResource);
                    }
                    UpdateNameMap(new S3PIWrapper.DataTypes.nmapTGI(ScriptInfo.TGI.Instance), ResourceName);
                    if (!SavePackage())
                    {
                        ScriptInfo.IsImported = false;
                        return false;
                    }
                    else
                    {
                        ScriptInfo.IsImported = true;
                        return true;
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                    ScriptInfo.IsImported = false;
                    return false;
                }
            }
        }

        /// <summary>
        /// Last match of FindResource, null after a miss; ExtractResource and the replace path in
        /// ImporterCallback read it.
        /// </summary>
        IResourceIndexEntry FoundResource;

        /// <summary>
        /// Rebuilt from scratch by each FindResources call.
        /// </summary>
        private List<ScriptTGIInfo> FoundResources;

        /// <summary>
        /// Assigning the path is the step that opens the package: a change calls
        /// OnPackageFilenameChanged with the current read/write mode.
        /// </summary>
        private string Filename
        {
            get { return filename; }
            set
            {
                // Re-assigning the same path does nothing; while the field is still null,
                // assigning null also returns here, because null differs from the empty string.
                if (this.filename != "" && this.filename == value)
                {
                    return;
                }
                // Once a package is open the path is fixed, so a later assignment is ignored
                // instead of reopening.
                if (this.CurrentPackage != null)
                {
                    return;
                }
                this.filename = value;
                OnPackageFilenameChanged(OpenPackageAsReadWrite);
            }
        }

        /// <summary>
        /// Keeps a dictionary from instance to name in a separate name-map resource, and creates
        /// that resource when the package lacks one.
        /// </summary>
        private void UpdateNameMap(nmapTGI TGI, string resourcename)
        {
            // Takes the first entry whose type equals the nmapTGI type, whatever its group and
            // instance.
            IResourceIndexEntry NameMap = CurrentPackage.Find(new string[] { "ResourceType" },
                new TypedValue[] { new TypedValue(typeof(uint), TGI.Type) });
            if (NameMap == null)
            {
                // A new map gets instance zero and the nmapTGI group, and starts with no data.
                IResourceKey nmapTGIBlock = new s3pi.Interfaces.AResource.TGIBlock(0, null,
                                                    TGI.Type, TGI.Group, (ulong)0);
                NameMap = CurrentPackage.AddResource(nmapTGIBlock, null, false);
            }
            if (NameMap == null) return;

            // The wrapper has to act as a dictionary from instance to name; when it does not, the
            // name is skipped without an error.
            IDictionary<ulong, string> NameEntriesHashes = WrapperDealer.GetResource(0, CurrentPackage, NameMap, false) as IDictionary<ulong, string>;
            if (NameEntriesHashes == null) return;
            // An existing instance has its name overwritten, so importing the same instance twice
            // keeps only the latest name.
            if (NameEntriesHashes.ContainsKey(TGI.Instance))
                NameEntriesHashes[TGI.Instance] = resourcename;
            else
                NameEntriesHashes.Add(TGI.Instance, resourcename);
            // Writes the edited dictionary back, casting the same object to IResource.
            CurrentPackage.ReplaceResource(NameMap, (IResource)NameEntriesHashes);
        }

        /// <summary>
        /// Returns true only after a write succeeds; no package, no usable path, read-only mode or
        /// any exception all give false.
        /// </summary>
        private bool SavePackage()
        {
            if (CurrentPackage != null)
            {
                if ((this.Filename != "" && this.Filename != null) || (m_RequestedFilename != "" && m_RequestedFilename != null))
                {
                    try
                    {
                        if (this.OpenPackageAsReadWrite)
                        {
                            if (Filename != "" && Filename != null)
                            {
                                // An opened file is first saved beside itself, for example a
                                // package at mods.package is written to mods.package.tmp, and is
                                // then closed so the original can be deleted.
                                this.CurrentPackage.SaveAs(Filename + ".tmp");
                                s3pi.Package.Package.ClosePackage(0, CurrentPackage);
                                // The temp file is moved over the original and the package
                                // reopened read/write only when the original still exists; the
                                // method returns true in both cases.
                                if (System.IO.File.Exists(Filename))
                                {
                                    System.IO.File.Delete(Filename);
                                    System.IO.File.Move(Filename + ".tmp", Filename);
                                    CurrentPackage = Package.OpenPackage(0, Filename, true);
                                }
                                return true;
                            }
                            else if ((m_RequestedFilename != "" && m_RequestedFilename != null))
                            {
                                // Without an opened file the package is saved straight to the
                                // requested path, which covers packages made by CreateNewPackage.
                                this.CurrentPackage.SaveAs(m_RequestedFilename);
                                return true;
                            }
                            return false;
                        }
                        else return false;
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                        return false;
                    }
                }
                else return false;
            }
            else return false;
        }

        /// <summary>
        /// Replaces CurrentPackage with an empty in-memory package; any exception from s3pi gives
        /// false.
        /// </summary>
        private bool CreateNewPackage()
        {
            try
            {
                CurrentPackage = Package.NewPackage(0);
                return true;
            }
            catch { return false; }
        }

        /// <summary>
        /// Caches the entry list when a package is open; with no package, the earlier list, null at
        /// first, decides the result.
        /// </summary>
        private bool GetResources()
        {
            if (this.CurrentPackage != null)
            {
                resourceList = this.CurrentPackage.GetResourceList;
            }
            if (resourceList == null)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Opens the current Filename with the given access if it exists on disk. On failure
        /// CurrentPackage keeps its old value and the user sees a message box followed by a
        /// copyable report.
        /// </summary>
        private void OnPackageFilenameChanged(bool ReadWrite)
        {
            if (Filename != null && Filename.Length > 0 && File.Exists(Filename))
            {
                string longName = Filename;
                if (longName.Length > 128)
                {
                    longName = System.IO.Path.GetDirectoryName(longName);
                    longName = longName.Substring(Math.Max(0, longName.Length - 40));
                    longName = @"..." + System.IO.Path.Combine(longName, System.IO.Path.GetFileName(Filename));
                }
                string file = Filename;

                // FileNotFoundException, DirectoryNotFoundException and PathTooLongException
                // derive from IOException, so they must be caught before it to get their own
                // messages; the last catch handles everything else.
                try
                {
                    CurrentPackage = Package.OpenPackage(0, file, ReadWrite);
                }
                catch (UnauthorizedAccessException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: The access requested is not permitted by the operating system for the specified path.", "UnauthorizedAccessException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (System.Security.SecurityException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: The caller does not have the required permission.", "SecurityException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (ArgumentNullException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: file path is null.", "ArgumentNullException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (FileNotFoundException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: The specified file could not be found.", "FileNotFoundException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (DirectoryNotFoundException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: The specified path could not be found.", "DirectoryNotFoundException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (PathTooLongException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: The length of path or the absolute path information for path exceeds the system-defined maximum length.", "PathTooLongException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (IOException ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: An I/O error occurred.", "IOException", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Unable to open file: " + file + "\nReason: An unexpected error occurred.", "Exception", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    CopyableMessageBox.Show("Message: \n" + ex.Message + "\n\nStack Trace: \n" + ex.StackTrace, "Copyable Exception Report:",
                     CopyableMessageBoxButtons.OK, CopyableMessageBoxIcon.Stop);
                }
            }
        }

        /// <summary>
        /// Guards Dispose so the save and close run at most once.
        /// </summary>
        private bool isDisposed = false;

        #region IDisposable Members

        /// <summary>
        /// Explicit disposal saves and closes the package, then stops the finalizer from running.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);//Disposing
            GC.SuppressFinalize(this);
        }

        #endregion

        /// <summary>
        /// The finalizer passes false, which does nothing beyond setting the disposed flag.
        /// </summary>
        ~AssemblyManager()
        {
            Dispose(false);//Not Disposing
        }

        protected virtual void Dispose(bool disposedStatus)
        {
            if (!isDisposed)
            {
                isDisposed = true;//Sets the Disposed Status to true, to prevent running more than once.

                // Saving and closing happen only on explicit Dispose; from the finalizer the
                // package object may already have been collected.
                if (disposedStatus)
                {
                    try
                    {
                        // In read-only mode this returns false and leaves the file as it was
                        // before the package is closed.
                        this.SavePackage();
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                    }
                    if (CurrentPackage != null) Package.ClosePackage(0, CurrentPackage);
                }
            }
        }

        /// <summary>
        /// Looks up the exact type, group and instance held in m_AssemblyData.ScriptInfo.TGI, so
        /// that TGI must be set before calling.
        /// </summary>
        private bool FindResource()
        {
            try
            {
                IResourceIndexEntry retval = CurrentPackage.Find(new string[] { "ResourceType", "ResourceGroup", "Instance" },
                    new TypedValue[] { new TypedValue(typeof(uint), m_AssemblyData.ScriptInfo.TGI.Type), new TypedValue(typeof(uint), m_AssemblyData.ScriptInfo.TGI.Group),
                    new TypedValue(typeof(ulong), m_AssemblyData.ScriptInfo.TGI.Instance) });
                if (retval == null)
                {
                    this.FoundResource = null;
                    return false;
                }
                else
                {
                    this.FoundResource = retval;
                    // Rewinds the entry's stream so later readers start from its first byte.
                    FoundResource.Stream.Position = 0;
                    return true;
                }
            }
            catch
            {
                // Any exception, including one from a null package, counts as not found.
                return false;
            }
        }

        /// <summary>
        /// Collects every resource whose type matches m_AssemblyData's TGI, ignoring group and
        /// instance.
        /// </summary>
        private bool FindResources()
        {
            try
            {
                this.FoundResources = new List<ScriptTGIInfo>();
                var retvals = CurrentPackage.FindAll(new string[] { "ResourceType" },
                    new TypedValue[] { new TypedValue(typeof(uint), m_AssemblyData.ScriptInfo.TGI.Type) });
                if (retvals != null)
                {
                    foreach (IResourceIndexEntry res in retvals)
                    {
                        if (res != null)
                        {
                            IResource resource = WrapperDealer.GetResource(0, CurrentPackage, res);
                            if (resource != null)
                            {
                                // Each resource's bytes are loaded through AssemblyInfo, so one
                                // entry that is not a valid assembly throws; the catch then
                                // returns false for the whole search even if entries were already
                                // gathered.
                                AssemblyInfo asseminfo = new AssemblyInfo(((ScriptResource.ScriptResource)resource).Assembly.ReadBytes(Convert.ToInt32(((ScriptResource.ScriptResource)resource).Assembly.BaseStream.Length)));
                                // The key is rebuilt from the entry's group and instance, with the
                                // type taken from AssemblyTGI's fixed constant.
                                ScriptTGIInfo sinfo = new ScriptTGIInfo(new ScriptInfo((ScriptResource.ScriptResource)resource, asseminfo, new AssemblyTGI(res.ResourceGroup, res.Instance)));
                                FoundResources.Add(sinfo);
                            }
                        }
                    }
                    // A package with no script resources gives false even though the search ran.
                    if (FoundResources.Count > 0) { return true; }
                    else return false;
                }
                else return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Backing field for OpenPackageAsReadWrite; initialize sets it to true and each
        /// constructor then overwrites it.
        /// </summary>
        bool m_OpenPackageAsReadWrite;

        /// <summary>
        /// Handles one assembly chosen by TGI. When filename is non-empty the list ends with
        /// exactly one AssemblyData; when it is null or empty the list stays empty.
        /// </summary>
        public AssemblyManager(bool ReadWrite, String filename, AssemblyTGI TGI)
        {
            // initialize has to run first, because it creates the m_AssemblyData and the list used
            // below.
            initialize();
            this.OpenPackageAsReadWrite = ReadWrite;
            m_FindAllAssemblies = false;

            if (filename != null && filename != "")
            {
                // Kept even when the file is missing, so a later import can save a new package
                // there.
                m_RequestedFilename = filename;
                if (File.Exists(filename))
                {
                    // Assigning an existing path opens the package through the Filename setter.
                    this.Filename = filename;
                    this.GetResources();
                }
                else
                {
                    this.Filename = null;
                }
                if (TGI != null)
                {
                    // FindResource reads this TGI, so it must be set before the lookup.
                    m_AssemblyData.ScriptInfo.TGI = TGI;
                }
                // When no package is open or nothing matches, the entry gets an empty ScriptInfo
                // for the TGI plus the callback, so the caller can still import into it.
                if (Filename != null && CurrentPackage != null)
                {
                    if (this.FindResource())
                    {
                        if (this.FoundResource != null)
                        {
                            // On a match the resource is extracted and parsed into a
                            // ScriptResource and an AssemblyInfo, and the importer callback is
                            // attached so ImportAssembly can replace it.
                            ScriptResource.ScriptResource foundScriptResource = new ScriptResource.ScriptResource(0, this.ExtractResource());
                            AssemblyInfo foundAssemblyInfo = new AssemblyInfo(foundScriptResource.Assembly.ReadBytes(Convert.ToInt32(foundScriptResource.Assembly.BaseStream.Length)));
                            m_AssemblyData.ScriptInfo = new ScriptInfo(foundScriptResource, foundAssemblyInfo, TGI);
                            m_AssemblyData.ScriptInfo.ImporterCallBack = new ICaller.ICallBack(this, "ImporterCallback");
                            this.AssemblyData.Add(m_AssemblyData);
                        }
                    }
                    else
                    { m_AssemblyData.ScriptInfo = new ScriptInfo(null, null, TGI); m_AssemblyData.ScriptInfo.ImporterCallBack = new ICaller.ICallBack(this, "ImporterCallback"); this.AssemblyData.Add(m_AssemblyData); }
                }
                else
                { m_AssemblyData.ScriptInfo = new ScriptInfo(null, null, TGI); m_AssemblyData.ScriptInfo.ImporterCallBack = new ICaller.ICallBack(this, "ImporterCallback"); this.AssemblyData.Add(m_AssemblyData); }
            }
        }

        /// <summary>
        /// Lists every script assembly in an existing package. Entries made here get no
        /// ImporterCallBack, so ImportAssembly on them only sets IsImported to false. A missing
        /// file leaves the list empty; with an open package, passing false for FindAllAssemblies
        /// throws NotSupportedException.
        /// </summary>
        public AssemblyManager(bool ReadWrite, String filename, Boolean FindAllAssemblies)
        {
            // Set before initialize, unlike in the other constructor; initialize does not change
            // it.
            m_RequestedFilename = filename;
            initialize();
            this.OpenPackageAsReadWrite = ReadWrite;
            m_FindAllAssemblies = FindAllAssemblies;
            if (filename != null && filename != "")
            {
                if (File.Exists(filename))
                {
                    this.Filename = filename;
                    this.GetResources();
                }
                else
                {
                    this.Filename = null;
                }
                if (Filename != null && CurrentPackage != null)
                {
                    if (FindAllAssemblies)
                    {
                        m_ListAssemblyData = new List<AssemblyData>();
                        // A default AssemblyTGI supplies the type that FindResources searches by;
                        // its zero group and instance play no part in the search.
                        m_AssemblyData.ScriptInfo.TGI = new AssemblyTGI();
                        if (this.FindResources())
                        {
                            for (int i = 0; i < this.FoundResources.Count; i++)
                            {
                                // After the loop m_AssemblyData refers to the last entry found.
                                m_AssemblyData = new AssemblyData(this.FoundResources[i].ScriptInfo);
                                this.m_ListAssemblyData.Add(m_AssemblyData);
                            }
                        }
                    }
                    else throw new NotSupportedException("Setting FindAllAssemblies to false is not supported, you should be defining the single resource to locate.");
                }
            }
        }

        /// <summary>
        /// Shared setup: a fresh AssemblyData, an empty list and read/write mode, which both
        /// constructors override right after.
        /// </summary>
        private void initialize()
        {
            m_AssemblyData = new AssemblyData();
            this.m_ListAssemblyData = new List<AssemblyData>();
            this.OpenPackageAsReadWrite = true;
        }

        private bool OpenPackageAsReadWrite
        {
            get { return m_OpenPackageAsReadWrite; }
            set { m_OpenPackageAsReadWrite = value; }
        }

        /// <summary>
        /// Gets the wrapper for FoundResource and returns its stream; an exception from that lookup
        /// is logged and gives null.
        /// </summary>
        private System.IO.Stream ExtractResource()
        {
            IResource ar = null;
            try
            {
                ar = WrapperDealer.GetResource(0, CurrentPackage, FoundResource, true);
            }
            catch (Exception ex) {
                Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
            }

            if (ar != null) return ar.Stream;
            return null;
        }

        private AssemblyData m_AssemblyData;

        private List<AssemblyData> m_ListAssemblyData;

        /// <summary>
        /// Returns the live list, so changes a caller makes to it show up in the manager too.
        /// </summary>
        public List<AssemblyData> AssemblyData
        {
            get { return m_ListAssemblyData; }
        }
    }
}
