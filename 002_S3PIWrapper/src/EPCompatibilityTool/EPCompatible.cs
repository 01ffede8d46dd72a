/*
 * Rewrites the EP flags byte on the resource index entries of one package, then saves and closes
 * it. Callers pick the flags through a constructor: a list of EP names, where each name found in
 * the s3pi EPFlags enum sets that value's bits, or a raw ulong that overrides the names. Setting
 * Package hands the path to Internal_Shared_Data, which opens the file and loads its resource
 * list; ConvertPackage walks that static list, and CleanUp saves, closes and clears the shared
 * state. Because that state is static, one package at a time is in work across all instances.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;

using s3pi.Interfaces;

namespace S3PIWrapper.EPCompatibilityTool
{
    /// <summary>
    /// EP Compatibility Tool
    /// </summary>
    public class EPCompatible : IDisposable
    {
        #region Dispose
        /// <summary>
        /// Makes Dispose idempotent: CleanUp, which saves the package, runs at most once per
        /// instance.
        /// </summary>
        private bool isDisposed;

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this); // Prevent finalization code for object, which has just had Dispose called on it, from executing.
        }

        /// <summary>
        /// The finalizer passes false, so CleanUp is skipped and a package is saved only when
        /// Dispose or ConvertPackage runs it.
        /// </summary>
        ~EPCompatible()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposedStatus)
        {
            if (!isDisposed)
            {
                isDisposed = true;
                if (disposedStatus)
                {
                    //deallocate managed objects
                    CleanUp();
                }
            }
        }

        #endregion

        #region Turn Bits On or Off
        /// <summary>
        /// The byte is widened to int before the OR, so only bits 0-7 can be set; TurnBitOn(0x01,
        /// 0x04) returns 0x05.
        /// </summary>
        public int TurnBitOn(int value, byte bitToTurnOn)
        {
            return value | bitToTurnOn;
        }

        public long TurnBitOn(long value, byte bitToTurnOn)
        {
            return value | bitToTurnOn;
        }

        /// <summary>
        /// ~ on a byte operand yields an int with all upper bits set, so only the low 8 bits can be
        /// cleared; TurnBitOff(0x1F, 0x04) returns 0x1B.
        /// </summary>
        public int TurnBitOff(int value, byte bitToTurnOff)
        {
            return value & ~bitToTurnOff;
        }

        /// <summary>
        /// Here the int from ~ is sign-extended to long, so bits 8-63 of value survive untouched.
        /// </summary>
        public long TurnBitOff(long value, byte bitToTurnOff)
        {
            return value & ~bitToTurnOff;
        }
        #endregion

        #region Cleanup
        /// <summary>
        /// Saves and then closes the shared package and clears the shared list and name; setting
        /// Filename to null goes through the Internal_Shared_Data setter, which resets
        /// CurrentPackage. Nothing else here calls SavePackage.
        /// </summary>
        private void CleanUp()
        {
            if (Internal_Shared_Data.CurrentPackage != null)
            {
                Internal_Shared_Data.CurrentPackage.SavePackage();
                s3pi.Package.Package.ClosePackage(0, Internal_Shared_Data.CurrentPackage);
            }
            Internal_Shared_Data.resourceList = null;
            Internal_Shared_Data.Filename = null;
        }
        #endregion

        #region Initialize Variables
        //defaults
        //initial values
        string EPCodeSet = "";

        /// <summary>
        /// Bits collected from the EP names; it is written with Convert.ToByte, which throws
        /// OverflowException above 255, and ConvertPackage turns that into a MessageBox and false.
        /// </summary>
        private int EPFlag;

        //supports more BitFlags
        private ulong? m_BitFlags = null;
        /// <summary>
        /// Raw flags from the ulong? constructor; only the low 8 bits reach an entry, through an
        /// unchecked (byte) cast.
        /// </summary>
        private ulong? BitFlags
        {
            get { return m_BitFlags; }
            set { m_BitFlags = value; }
        }

        /// <summary>
        /// Set only by the ulong? constructor when its argument is non-null; it makes
        /// ConvertPackage ignore EPFlag.
        /// </summary>
        bool HaveArbitraryBitFlags = false;

        //defaults
        string m_Package = "";

        EEPOverridableTypes<uint> EPOverridableTypes;

        /// <summary>
        /// Starts as { "EP0" }; the list constructor replaces it with the caller's own list object,
        /// and the ulong? constructor with a single hex string.
        /// </summary>
        List<string> m_ConvertedEPCode;
        #endregion
        #region Constructor
        public EPCompatible()
        {
            //Sets defaults
            initialize();
        }

        /// <summary>
        /// Walks every EPFlags value as a byte; each whose name appears in EPCodes ORs its bits
        /// into EPFlag and is appended to EPCodeSet, so two matches give
        /// "EP0,&lt;first&gt;,&lt;second&gt;". Codes that match no enum name set nothing but stay
        /// in ConvertedEPCode.
        /// </summary>
        public EPCompatible(List<string> EPCodes)
        {
            initialize();// Sets defaults

            ConvertedEPCode = EPCodes;

            foreach (byte EPBitFlag in Enum.GetValues(typeof(s3pi.Interfaces.EPFlags)))
            {
                string EPFlagString = Enum.GetName(typeof(s3pi.Interfaces.EPFlags), EPBitFlag);
                if (EPCodes.Contains(EPFlagString))
                {
                    EPFlag = TurnBitOn(EPFlag, EPBitFlag);
                    EPCodeSet = EPCodeSet + "," + EPFlagString;
                }
            }
        }

        //Constructor needed to facilitate more than 16 Bit Flags.  This constructor will override any other configuration
        public EPCompatible(ulong? ArbitraryBitFlags)
        {
            initialize();// Sets defaults

            //Using uLong is a hack, C# doesn't have variable number of byte support, but it does for string arrays    
            if (ArbitraryBitFlags != null)
            {
                HaveArbitraryBitFlags = true;
                BitFlags = ArbitraryBitFlags;
                ConvertedEPCode = new List<string>();
                ConvertedEPCode.Add("0x" + BitFlags.Value.ToString("X"));
            }
        }

        /// <summary>
        /// Every constructor calls this first, so later assignments override these values; it also
        /// builds a new EEPOverridableTypes, whose constructor throws if two type IDs collide.
        /// </summary>
        private void initialize()
        {
            //default values
            EPFlag = 0;//Default
            EPCodeSet = "EP0";

            ConvertedEPCode = new List<string>();
            ConvertedEPCode.Add("EP0");

            EPOverridableTypes = new EEPOverridableTypes<uint>();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Besides storing the path, the setter hands it to Internal_Shared_Data, which closes the
        /// previous package without calling SavePackage, opens the file if it exists and reloads
        /// the shared list. The getter reads only m_Package, so after a missing file Package is
        /// non-empty while the list is null, and ConvertPackage then fails inside its try.
        /// </summary>
        public string Package
        {
            get
            {
                return m_Package;
            }
            set
            {
                m_Package = value;

                S3PIWrapper.Internal_Shared_Data.Filename = Package;
                S3PIWrapper.Internal_Shared_Data.GetResources();
            }
        }

        public List<string> ConvertedEPCode
        {
            get
            {
                return m_ConvertedEPCode;
            }
            private set
            {
                m_ConvertedEPCode = value;
            }
        }
        #endregion

        #region Convert Package Overloads
        /// <summary>
        /// With raw flags, the low byte of BitFlags goes only to entries whose type is in
        /// EPOverridableTypes; with EPFlag 0, every entry of any type is set to 0; otherwise EPFlag
        /// goes to the overridable types only. Success calls CleanUp, which clears the shared list,
        /// so Package must be assigned again before another call; any exception, the empty-Package
        /// one included, becomes a MessageBox and false, and CleanUp is not run.
        /// </summary>
        public bool ConvertPackage()
        {
            try
            {
                if (Package == "")
                {
                    throw new System.InvalidOperationException("When coverting a package, the package filename must be defined.  Call  property .Package = filename");
                }

                //To add an Arbitrary number of BitFlags
                if (HaveArbitraryBitFlags)
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        foreach (uint ResourceType in EPOverridableTypes)
                        {
                            // EPOverridableTypes holds no duplicates, so each entry is written at
                            // most once.
                            if (rie.ResourceType == ResourceType)
                            {
                                DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                                // The (byte) cast keeps the low 8 bits: BitFlags 0x1234 writes
                                // 0x34, while the log line prints the full value.
                                rie.EpFlags = (EPFlags)(byte)BitFlags.Value;
                                Console.WriteLine("Setting Arbitrary BitFlags: 0x" + BitFlags.Value.ToString("X4") + " on: " + Key.ToString());
                            }
                        }
                    }
                    this.CleanUp();
                    return true;
                }
                else if (EPFlag == 0)// Default Code, Should'nt be needed, but in case...
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                        rie.EpFlags = (EPFlags)Convert.ToByte(EPFlag);
                        Console.WriteLine("Settings EPs: " + EPCodeSet + " EPFlags: 0x" + Convert.ToUInt32(EPFlag).ToString("X4") + " on: " + Key.ToString());
                    }
                    this.CleanUp();
                    return true;
                }
                else
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        foreach (uint ResourceType in EPOverridableTypes)
                        {
                            if (rie.ResourceType == ResourceType)
                            {
                                DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                                rie.EpFlags = (EPFlags)Convert.ToByte(EPFlag);
                                Console.WriteLine("Settings EPs: " + EPCodeSet + " EPFlags: 0x" + Convert.ToUInt32(EPFlag).ToString("X4") + " on: " + Key.ToString());
                            }
                        }
                    }
                    this.CleanUp();
                    return true;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Same branches and cleanup as ConvertPackage(), but progress goes to ControlToUpdate
        /// instead of the console. When FormToUpdate is given, each write repaints it and sleeps
        /// 100 ms on the calling thread, so 500 matching entries take at least 50 seconds and the
        /// form repaints without processing input.
        /// </summary>
        public bool ConvertPackage(Form FormToUpdate, ToolStripStatusLabel ControlToUpdate)
        {
            try
            {
                if (Package == "")
                {
                    throw new System.InvalidOperationException("When coverting a package, the package filename must be defined.  Call  property .Package = filename");
                }
                //To add an Arbitrary number of BitFlags
                if (HaveArbitraryBitFlags)
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        foreach (uint ResourceType in EPOverridableTypes)
                        {
                            if (rie.ResourceType == ResourceType)
                            {
                                DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                                rie.EpFlags = (EPFlags)(byte)BitFlags.Value;
                                if (ControlToUpdate != null)
                                {
                                    ControlToUpdate.Text = "Setting Arbitrary BitFlags: 0x" + BitFlags.Value.ToString("X4") + " on: " + Key.ToString();
                                }

                                if (FormToUpdate != null)
                                {
                                    FormToUpdate.Update();
                                    System.Threading.Thread.Sleep(100);
                                }
                            }
                        }
                    }
                    CleanUp();
                    return true;
                }
                else if (EPFlag == 0)// Default Code, Should'nt be needed, but in case...
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                        rie.EpFlags = (EPFlags)Convert.ToByte(EPFlag);
                        if (ControlToUpdate != null)
                        {
                            ControlToUpdate.Text = "Settings EPs: " + EPCodeSet + " EPFlags: 0x" + Convert.ToUInt32(EPFlag).ToString("X4") + " on: " + Key.ToString();
                        }

                        if (FormToUpdate != null)
                        {
                            FormToUpdate.Update();
                            System.Threading.Thread.Sleep(100);
                        }
                    }
                    CleanUp();
                    return true;
                }
                else
                {
                    foreach (IResourceIndexEntry rie in S3PIWrapper.Internal_Shared_Data.resourceList)
                    {
                        foreach (uint ResourceType in EPOverridableTypes)
                        {
                            if (rie.ResourceType == ResourceType)
                            {
                                DataTypes.GenericTGI Key = new DataTypes.GenericTGI(rie.ResourceType, rie.ResourceGroup, rie.Instance);
                                rie.EpFlags = (EPFlags)Convert.ToByte(EPFlag);
                                if (ControlToUpdate != null)
                                {
                                    ControlToUpdate.Text = "Settings EPs: " + EPCodeSet + " EPFlags: 0x" + Convert.ToUInt32(EPFlag).ToString("X4") + " on: " + Key.ToString();
                                }

                                if (FormToUpdate != null)
                                {
                                    FormToUpdate.Update();
                                    System.Threading.Thread.Sleep(100);
                                }
                            }
                        }
                    }
                    CleanUp();
                    return true;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
                return false;
            }
        }
        #endregion
    }
}
