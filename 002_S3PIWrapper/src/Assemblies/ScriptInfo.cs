/*
 * Holds one script assembly from a package: its ScriptResource, the parsed AssemblyInfo, its TGI
 * key, and flags for the last import and export. The setters are internal, so code outside this
 * assembly changes state only through ImportAssembly and ExportAssembly. ImportAssembly passes
 * itself, a file path and a name to the ImporterCallBack that AssemblyManager attaches, and stores
 * the returned boolean in IsImported. ExportAssembly writes the assembly bytes into a directory
 * unless a file already there matches by format and size.
 */
using System;
using ScriptResource;
using System.IO;
using S3PIWrapper.DataTypes;

using s3pi.Interfaces;
using s3pi.Package;
using Microsoft.VisualBasic;

using ICall;

namespace S3PIWrapper.Assemblies
{
    public class ScriptInfo : IScriptInfo
    {
        /// <summary>
        /// Set by AssemblyManager; when it is null, ImportAssembly fails without calling anything.
        /// </summary>
        private ICaller.ICallBack m_ImporterCallBack;
        public ICaller.ICallBack ImporterCallBack
        {
            get { return m_ImporterCallBack; }
            internal set { m_ImporterCallBack = value; }
        }

        /// <summary>
        /// The default state has no ScriptResource, so Unknown1 and Unknown2 throw a
        /// NullReferenceException until one is set.
        /// </summary>
        public ScriptInfo()
        {
            ScriptResource = null;
            AssemblyInfo = new AssemblyInfo();
            TGI = new AssemblyTGI();
            IsExported = false;
            IsImported = false;
        }

        public ScriptInfo(ScriptResource.ScriptResource ScriptResource, AssemblyInfo AssemblyInfo, AssemblyTGI TGI)
        {
            this.ScriptResource = ScriptResource;
            this.AssemblyInfo = AssemblyInfo;
            this.TGI = TGI;
            IsExported = false;
            IsImported = false;
        }

        private AssemblyTGI m_TGI;

        public AssemblyTGI TGI
        {
            get { return m_TGI; }
            internal set { m_TGI = value; }
        }

        private AssemblyInfo m_AssemblyInfo;

        public AssemblyInfo AssemblyInfo
        {
            get { return m_AssemblyInfo; }
            internal set { m_AssemblyInfo = value; }
        }

        /// <summary>
        /// Reads and writes go straight to the ScriptResource, so one has to be set.
        /// </summary>
        public byte Unknown1
        {
            get { return m_ScriptResource.Unknown1; }
            internal set { m_ScriptResource.Unknown1 = value; }
        }

        public UInt32 Unknown2
        {
            get { return m_ScriptResource.Unknown2; }
            internal set { m_ScriptResource.Unknown2 = value; }
        }

        private ScriptResource.ScriptResource m_ScriptResource;

        internal ScriptResource.ScriptResource ScriptResource
        {
            get { return m_ScriptResource; }
            set { m_ScriptResource = value; }
        }

        private bool m_IsExported;

        public bool IsExported
        {
            get { return m_IsExported; }
            internal set { m_IsExported = value; }
        }

        private bool m_IsImported;

        public bool IsImported
        {
            get { return m_IsImported; }
            internal set { m_IsImported = value; }
        }

        public void ImportAssembly(string AssemblyToImport, string ResourceName)
        {
            if (ImporterCallBack != null)
            {
                // The arguments are in ImporterCallback's order: this ScriptInfo, then the file
                // path, then the resource name.
                object[] invokArgs;
                invokArgs = new Object[3];
                invokArgs[0] = this;
                invokArgs[1] = AssemblyToImport;
                invokArgs[2] = ResourceName;
                // The callback also sets IsImported itself; this line overwrites it with the
                // converted return value.
                IsImported = System.Convert.ToBoolean(ImporterCallBack.Invoke(invokArgs));
            }
            else
            {
                IsImported = false;
                return;
            }
        }

        public void ExportAssembly(String ExportPath)
        {
            // The path is joined by plain concatenation, so ExportPath must end with a separator:
            // out\ with Foo gives out\Foo.dll, while out gives outFoo.dll.
            string exportFilepath = ExportPath + this.AssemblyInfo.Name + ".dll";
            bool doExport = false;
            if (Directory.Exists(ExportPath))
            {
                if (!(File.Exists(exportFilepath)))
                {
                    doExport = true;
                }
                else
                {
                    // An existing file is loaded as an assembly for comparison; a file that is not
                    // a valid assembly throws out of this method.
                    FileStream fs = new FileStream(exportFilepath, FileMode.Open, FileAccess.Read);
                    BinaryReader br = new BinaryReader(fs);
                    byte[] existingAssembly = br.ReadBytes(Convert.ToInt32(br.BaseStream.Length));
                    br.Close();
                    AssemblyInfo existingAssemblyInfo = new AssemblyInfo(existingAssembly);

                    // Export is skipped only when name, version, culture, token and the
                    // two-decimal size all match and the exact sizes are equal too.
                    if (existingAssemblyInfo.AssemblyFormat == this.AssemblyInfo.AssemblyFormat)
                    {
                        if (existingAssemblyInfo.Size == this.AssemblyInfo.Size)
                        { doExport = false; } else { doExport = true; }
                    }
                    else
                    {
                        doExport = true;
                    }
                }

                if (doExport)
                {
                    Console.Write("Assembly Needs Exporting: " + this.TGI.ToString());
                    try
                    {
                        // Reads from the assembly stream's current position and overwrites any
                        // existing file; any failure sets IsExported to false instead of throwing.
                        byte[] assembly = this.ScriptResource.Assembly.ReadBytes(Convert.ToInt32(this.ScriptResource.Assembly.BaseStream.Length));
                        FileStream fs = new FileStream(exportFilepath, FileMode.Create, FileAccess.Write);
                        BinaryWriter bw = new BinaryWriter(fs);
                        bw.Write(assembly);
                        bw.Flush();
                        bw.Close();
                        IsExported = true;
                        Console.Write(" Exported To -> " + exportFilepath + "\n");
                    }
                    catch
                    {
                        IsExported = false;
                        Console.Write(" Not Exported To -> " + exportFilepath + "\n");
                    }
                }
                else
                {
                    // An unchanged file leaves IsExported at its previous value.
                    Console.Write("Assembly Does Not Need Exporting: " + this.TGI.ToString());
                    Console.Write(" Not Exported To -> " + exportFilepath + "\n");
                    return;
                }
            }
            else
            {
                // A missing directory throws before anything is written.
                throw new DirectoryNotFoundException("Could not find export path: " + ExportPath);
            }
        }
    }
}
