/*
 * Opens an existing package file or starts a new one, adds or replaces one XML tuning resource
 * holding a fixed document, records the resource name in the package's name map, and writes the
 * package back to disk. The constructor does all the work: setting Filename opens the package,
 * FindResource looks the resource up by type, group and instance, and CreateXMLTuningResource
 * writes it, updates the name map and saves. CurrentPackage is the shared state. SavePackage
 * closes and releases it after replacing an existing file; otherwise Dispose saves once more and
 * closes it. WasXMLTuningImported reports whether the write succeeded.
 */
#region Using Libraries
using System;
using System.IO;
using System.Collections.Generic;

using ICall;

using s3pi.Interfaces;
using s3pi.Package;
using s3pi.WrapperDealer;
#endregion

namespace S3PIWrapper
{
    /// <summary>
    /// Manager for XML Tuning resources
    /// </summary>
    public class XMLTuningManager : IDisposable
    {
        #region Attributes

        #region private
        /// <summary>
        /// Holds the key of the tuning resource: group 0 and instance 0 from initialize, unless the
        /// constructor receives a non-null TGI.
        /// </summary>
        private XMLTuningTGI XML_TGI;
        private string ResourceName;

        /// <summary>
        /// Set by FindResource and used by the replace path as the entry to overwrite.
        /// </summary>
        private IResourceIndexEntry FoundResource = null;

        private IList<IResourceIndexEntry> resourceList;

        /// <summary>
        /// Stays null until Filename opens an existing file or CreateNewPackage runs, and is set
        /// back to null after SavePackage swaps files, so callers check it before use.
        /// </summary>
        private IPackage CurrentPackage = null;

        /// <summary>
        /// filename is set only for a file that existed at construction, while m_RequestedFilename
        /// keeps the given path and is the save target for a new package.
        /// </summary>
        private string filename, m_RequestedFilename;
        private bool isDisposed = false;

        private bool m_IsXMLTuningImported = false;
        #endregion
        #endregion

        #region Methods

        #region private
        #region Private Methods

        /// <summary>
        /// Matches type, group and instance together, and on a match rewinds the entry's stream to
        /// position 0 so later reads start at the beginning. Any exception, such as CurrentPackage
        /// being null, gives false, the same as no match.
        /// </summary>
        private bool FindResource()
        {
            try
            {
                IResourceIndexEntry tuningEntry = CurrentPackage.Find(
                            new string[] { "ResourceType", "ResourceGroup", "Instance" },
                            new TypedValue[] {
                                new TypedValue(typeof(uint), TGI.Type),
                                new TypedValue(typeof(uint), TGI.Group),
                                new TypedValue(typeof(ulong), TGI.Instance)
                            });

                if (tuningEntry == null)
                {
                    FoundResource = null;
                    return false;
                }
                FoundResource = tuningEntry;
                FoundResource.Stream.Position = 0L;
                return true;
            }
            catch
            {
                return false;
            }
        }

        private string Filename
        {
            get { return filename; }
            set
            {
                // Setting the same non-empty path again is ignored, and setting null while the
                // field is already null also returns here because null == null.
                if (filename != "" && filename == value)
                    return;

                // Once a package is open the path can no longer change, so the open package and
                // the filename stay matched.
                if (CurrentPackage != null)
                    return;

                filename = value;

                OnPackageFilenameChanged();
            }
        }

        /// <summary>
        /// Uses the first entry of the name-map type, or adds one with that type and group and
        /// instance 0. The wrapper is treated as a map from instance to name, where an existing key
        /// is overwritten and a new one added, and the entry is then replaced so the change is
        /// stored.
        /// </summary>
        private void UpdateNameMap(S3PIWrapper.DataTypes.nmapTGI TGI, string resourcename)
        {
            var nameMapEntry = CurrentPackage.Find(new string[] { "ResourceType" }, new TypedValue[] { new TypedValue(typeof(uint), TGI.Type) });
            if (nameMapEntry == null)
            {
                var key = new AResource.TGIBlock(0, null, TGI.Type, TGI.Group, 0);
                nameMapEntry = CurrentPackage.AddResource(key, null, false);
            }

            // If the entry cannot be found or added, or does not read as a dictionary, the name
            // map is left unchanged.
            if (nameMapEntry == null)
                return;

            var nmap = WrapperDealer.GetResource(0, CurrentPackage, nameMapEntry) as IDictionary<ulong, string>;
            if (nmap == null)
                return;

            if (nmap.ContainsKey(TGI.Instance))
                nmap[TGI.Instance] = resourcename;
            else
                nmap.Add(TGI.Instance, resourcename);

            CurrentPackage.ReplaceResource(nameMapEntry, (IResource)nmap);
        }

        /// <summary>
        /// Returns true only when a save was made, and false with no open package, no path, or an
        /// exception, which is printed to the console.
        /// </summary>
        private bool SavePackage()
        {
            if (CurrentPackage != null)
            {
                if ((Filename != "" && Filename != null) || (m_RequestedFilename != "" && m_RequestedFilename != null))
                {
                    try
                    {
                        if (Filename != "" && Filename != null)
                        {
                            // Saves beside the original first, so the original stays intact until
                            // the swap. For example "a.package" is written as "a.package.tmp",
                            // then the original is deleted and the temp file renamed.
                            CurrentPackage.SaveAs(Filename + ".tmp");
                            // The package is closed before the swap and let go, so Dispose does
                            // not save it again.
                            Package.ClosePackage(0, CurrentPackage);
                            CurrentPackage = null;

                            // The swap happens only when the original file still exists.
                            if (System.IO.File.Exists(Filename))
                            {
                                System.IO.File.Delete(Filename);
                                System.IO.File.Move(Filename + ".tmp", Filename);
                            }

                            return true;
                        }
                        else if (m_RequestedFilename != "" && m_RequestedFilename != null)
                        {
                            // A new package is saved straight to the requested path and stays
                            // open, so Dispose saves it again and then closes it.
                            CurrentPackage.SaveAs(m_RequestedFilename);
                            return true;
                        }
                        else
                            return false;
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace);
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        private bool CreateNewPackage()
        {
            try
            {
                CurrentPackage = Package.NewPackage(0);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Returns false when no resource list could be obtained.
        /// </summary>
        private bool GetResources()
        {
            if (CurrentPackage != null)
                resourceList = CurrentPackage.GetResourceList;

            if (resourceList == null)
                return false;

            return true;
        }

        private void OnPackageFilenameChanged()
        {
            // Only a path that exists on disk is opened, and a null or empty path leaves
            // CurrentPackage as it was.
            if (Filename != null && Filename.Length > 0 && System.IO.File.Exists(Filename))
            {
                string shortFileName = Filename;
                // For example, with a 200-character path this keeps the last 40 characters of the
                // directory, prefixes "..." and joins the file name.
                if (shortFileName.Length > 128)
                {
                    shortFileName = System.IO.Path.GetDirectoryName(shortFileName);
                    shortFileName = shortFileName.Substring(Math.Max(0, shortFileName.Length - 40));

                    shortFileName = "..." + System.IO.Path.Combine(shortFileName, System.IO.Path.GetFileName(Filename));
                }

                CurrentPackage = Package.OpenPackage(0, Filename, true);
            }
        }
        #endregion
        #endregion
        #region public
        #region Dispose methods
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~XMLTuningManager() { Dispose(false); }

        /// <summary>
        /// Only the first call does any work, because the flag is set before saving. The finalizer
        /// passes false and leaves the package alone. Save errors are printed, so closing still
        /// runs.
        /// </summary>
        protected virtual void Dispose(bool disposedStatus)
        {
            if (!isDisposed)
            {
                isDisposed = true;
                if (disposedStatus)
                {
                    try { SavePackage(); }
                    catch (Exception ex) { Console.WriteLine(ex.Message + "\n\n" + ex.StackTrace); }
                    if (CurrentPackage != null) Package.ClosePackage(0, CurrentPackage);
                }
            }
        }
        #endregion

        #region Constructor(s)

        /// <summary>
        /// A null or empty filename leaves the manager with no package and nothing imported.
        /// </summary>
        public XMLTuningManager(string filename, XMLTuningTGI TGI, string ResourceName)
        {
            this.initialize();

            this.ResourceName = ResourceName;

            if (filename != null && filename != "")
            {
                m_RequestedFilename = filename;

                // An existing file is opened through Filename and its resources are listed.
                // Otherwise Filename stays null and a new package is created below.
                if (System.IO.File.Exists(filename))
                {
                    this.Filename = filename;
                    this.GetResources();
                }
                else
                {
                    this.Filename = null;
                }

                if (TGI != null)
                {
                    this.TGI = TGI;
                }

                // There are three outcomes: an opened file with the resource found is replaced, an
                // opened file without it gets the resource added, and no open package means a new
                // package plus an add.
                if (this.Filename != null && this.CurrentPackage != null)
                {
                    if (this.FindResource())
                    {
                        if (this.FoundResource != null)
                        {
                            CreateXMLTuningResource(true, false);
                        }
                    }
                    else
                    {
                        CreateXMLTuningResource(false, false);
                    }
                }
                else
                {
                    CreateXMLTuningResource(false, true);
                }
            }
        }

        /// <summary>
        /// Both branches build the same fixed XML document in memory. replace overwrites
        /// FoundResource, and otherwise a new entry keyed by the TGI is added. The flag becomes
        /// true on success and stays false if any step throws.
        /// </summary>
        private void CreateXMLTuningResource(bool replace, bool createpackage)
        {
            if (createpackage)
            {
                CreateNewPackage();
            }

            if (replace)
            {
                try
                {
                    var key = new AResource.TGIBlock(0, null, TGI.Type, TGI.Group, TGI.Instance);

                    MemoryStream ms = new MemoryStream();
                    StreamWriter sw = new StreamWriter(ms);
                    sw.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
                    sw.WriteLine("<base>");
                    sw.WriteLine("  <Current_Tuning>");
                    sw.WriteLine("    <kHaveGlobalMod value=\"True\" />");
                    sw.WriteLine("    </Current_Tuning>");
                    sw.WriteLine("</base>");
                    // Flush pushes the written text into the MemoryStream before TextResource
                    // reads it, and the writer is not disposed, so the stream stays open.
                    sw.Flush();

                    TextResource.TextResource xmltuning = new TextResource.TextResource(0, ms);

                    this.CurrentPackage.ReplaceResource(this.FoundResource, xmltuning);

                    // The name map update and the save follow the resource change, so the saved
                    // file holds both.
                    this.UpdateNameMap(new DataTypes.nmapTGI(TGI.Instance), ResourceName);
                    this.SavePackage();

                    this.m_IsXMLTuningImported = true;
                }
                catch
                {
                    this.m_IsXMLTuningImported = false;
                }
            }
            else
            {
                try
                {
                    var key = new AResource.TGIBlock(0, null, TGI.Type, TGI.Group, TGI.Instance);

                    MemoryStream ms = new MemoryStream();
                    StreamWriter sw = new StreamWriter(ms);
                    sw.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
                    sw.WriteLine("<base>");
                    sw.WriteLine("  <Current_Tuning>");
                    sw.WriteLine("    <kHaveGlobalMod value=\"True\" />");
                    sw.WriteLine("    </Current_Tuning>");
                    sw.WriteLine("</base>");
                    sw.Flush();

                    TextResource.TextResource xmltuning = new TextResource.TextResource(0, ms);

                    // Adds a new entry under the TGI key using the text resource's stream.
                    this.CurrentPackage.AddResource(key, xmltuning.Stream, true);

                    this.UpdateNameMap(new DataTypes.nmapTGI(TGI.Instance), ResourceName);
                    this.SavePackage();

                    this.m_IsXMLTuningImported = true;
                }
                catch
                {
                    this.m_IsXMLTuningImported = false;
                }
            }
        }

        #endregion
        #endregion

        #region public
        #region public Properties
        /// <summary>
        /// True only after CreateXMLTuningResource has completed without an exception.
        /// </summary>
        public bool WasXMLTuningImported
        {
            get { return m_IsXMLTuningImported; }
        }

        public XMLTuningTGI TGI
        {
            get { return XML_TGI; }
            private set { XML_TGI = value; }
        }
        #endregion

        #region Initialisation
        /// <summary>
        /// Sets the defaults before the constructor applies its arguments.
        /// </summary>
        private void initialize()
        {
            this.TGI = new XMLTuningTGI();

            this.ResourceName = "";

            m_IsXMLTuningImported = false;
        }

        #endregion
        #endregion
        #endregion
    }
}
