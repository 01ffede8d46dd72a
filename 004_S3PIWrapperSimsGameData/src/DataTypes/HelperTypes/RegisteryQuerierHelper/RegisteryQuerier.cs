using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Microsoft.Win32;
using DebugConsoleControl;
using S3PIWrapper.SimsGameData.DataTypes.HelperTypes.ReleaseDateHelper;
using System.Diagnostics;

namespace S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper
{
    /// <summary>
    /// Class for querying the windows registry for game metrics via the game name.
    /// </summary>
    public class RegisteryQuerier : S3PIWrapper.SimsGameData.DataTypes.HelperTypes.RegisteryQuerierHelper.IRegisteryQuerier
    {

        #region Fields: Registry Info Constants

        // -- PRIMARY KEY HIVE: HKEY_LOCAL_MACHINE
        // -- SUB KEY (SOFTWARE) PATH\Secondary Key Charicteristics: Uninstall\{ProductCode}
        // - Values:
        //  -- DisplayName: The Game Product Name; Ex: The Sims 3
        //  -- InstallLocation: The drive location the game was installed; Ex: C:\Program Files (x86)\The Sims 3\
        //  -- Language: The Game Language Code Based on LCID located here: http://msdn.microsoft.com/en-us/goglobal/bb964664; Ex: 1033 = "English Language (US)"
        //	-- ProductCode: The GUID associtiated with the game installer.

        private string m_GameUninstallProductCode = "";
        /// <summary>
        /// Holds the game name the constructors were given; it is compared against each uninstall
        /// entry's DisplayName after the trademark and registered signs are removed, and it also
        /// forms part of the Sims2 language key path.
        /// </summary>
        private string m_GameName = "";

        /// <summary>
        /// Value name read for a Sims3 install path.
        /// </summary>
        private const string REGKEY_INSTALLLOCATIONKEY = "InstallLocation";
        /// <summary>
        /// Sims2 has no usable InstallLocation value, so its path is taken from the uninstall
        /// command and the executable name is cut off.
        /// </summary>
        private const string REGKEY_INSTALLLOCATIONKEY_SIMS2 = "UninstallString";
        private const string REGKEY_LANGUAGEKEY = "Language";
    
        /// <summary>
        /// Full key paths as Registry.GetValue needs them, hive name included; the product code is
        /// appended directly, so these must end in a backslash.
        /// </summary>
        private const string REGKEY_UNINSTALL_32BIT = "HKEY_LOCAL_MACHINE\\Software\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\";
        private const string REGKEY_UNINSTALL_64BIT = "HKEY_LOCAL_MACHINE\\Software\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\";
    
        /// <summary>
        /// Sims2 keeps its language under a key named after the game, with "\1.0\" appended, and
        /// not under its uninstall entry.
        /// </summary>
        private const string REGKEY_UNINSTALL_32BIT_SIMS2_LANGUAGE = "HKEY_LOCAL_MACHINE\\Software\\EA GAMES\\";
        private const string REGKEY_UNINSTALL_64BIT_SIMS2_LANGUAGE = "HKEY_LOCAL_MACHINE\\Software\\Wow6432Node\\EA GAMES\\";
        /// <summary>
        /// These omit the hive name because they are passed to Registry.LocalMachine.OpenSubKey,
        /// which is already rooted at HKEY_LOCAL_MACHINE.
        /// </summary>
        private const string REGKEY_UNINSTALL_32BIT_SUBKEY = "Software\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\"; // -- The starting point to iterate.
        private const string REGKEY_UNINSTALL_64BIT_SUBKEY = "Software\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\Uninstall\\"; // -- The starting point to iterate.
    
        /// <summary>
        /// The architecture lookup reads this key every time it is called; nothing is cached.
        /// </summary>
        private const string REGKEY_ARCHITECTURE = "HKEY_LOCAL_MACHINE\\SYSTEM\\CurrentControlSet\\Control\\Session Manager\\Environment\\";
        private const string REGKEY_ARCHITECTURE_KEY = "PROCESSOR_ARCHITECTURE";

        #endregion

        #region Fields: Logging

        /// <summary>
        /// ConsoleLogger is only created by InitializeLogger, so it stays null after the default
        /// constructor. Any call that logs will then throw a NullReferenceException.
        /// </summary>
        private DebugConsoleControl.DebugConsoleControl ConsoleLogger;
        private DebugConsoleControl.IAssembly.AssemblyInfo AssemblyInfo;

        private string m_AssemblyName;
        private string m_ApplicationName;
        private string m_ApplicationPath;
        private string m_ApplicationLogPath;

        #endregion

        #region Fields: Instance Data

        private string m_GamePath;
        private UInt16 m_GameLanguageCode;
        private string m_GameLanguageName;
        private bool m_GameIsInstalled;

        private GameType m_GameType;
        /// <summary>
        /// Product codes given by the caller. When this list is non-empty, the search matches key
        /// names against it rather than matching display names.
        /// </summary>
        private List<ProductGuidType> m_ProductCodes;

        /// <summary>
        /// Only the display-name search adds to this list, so a match found through caller-supplied
        /// codes leaves it empty.
        /// </summary>
        private List<ProductGuidType> m_FoundProductCodes;

        #endregion

        #region Constructor / Destructor

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public RegisteryQuerier()
            : base()
        {
            // The default constructor runs no search and creates no logger, so the properties keep
            // the "unknown"/0/false defaults.
            Initialize();
        }

        /// <summary>
        /// Constructor accepting the Game Name and Game Type to operate on.
        /// </summary>
        /// <param name="gameType"></param>
        /// <param name="gameName"></param>
        public RegisteryQuerier(GameType gameType, string gameName)
            : base()
        {
            // Initialize resets m_GameName, m_GameType and m_ProductCodes, so it must run before
            // they are assigned. The search must run after they are assigned, because it reads
            // them.
            Initialize();
            InitializeLogger();
            
            m_GameName = gameName;
            m_GameType = gameType;
            // The registry search runs inside the constructor, so an exception from an unreadable
            // key comes out of the constructor.
            SearchRegistryForGameByName();
        }

        /// <summary>
        /// Constructor accepting the Game Name, Game Type, and a ProductGuid list to operate on.
        /// </summary>
        /// <param name="gameType"></param>
        /// <param name="gameName"></param>
        public RegisteryQuerier(GameType gameType, string gameName, List<ProductGuidType> ProductCodes)
            : base()
        {
            Initialize();
            InitializeLogger();
            
            m_GameName = gameName;
            m_GameType = gameType;
            m_ProductCodes = ProductCodes;
            SearchRegistryForGameByName();
        }

        /// <summary>
        /// The finalizer writes the log file, so the log is flushed only when the object is
        /// collected. ConsoleLogger is null there for the default constructor, which the catch
        /// absorbs.
        /// </summary>
        ~RegisteryQuerier()
        {
            // Writes out the log, ignoring any exception.
            try
            {
                ConsoleLogger.AutoWriteLogFile(m_ApplicationPath, m_ApplicationLogPath, m_ApplicationName);
            }
            catch { }            
        }

        #endregion

        #region Methods: Intialization

        private void InitializeLogger()
        {
            AssemblyInfo = new DebugConsoleControl.IAssembly.AssemblyInfo();
            m_AssemblyName = "RegisteryQuerier";
            // Example: with an assembly Title of "Foo", the log name is "Foo_RegisteryQuerier" and
            // the log folder is "Foo_Logs".
            m_ApplicationName = AssemblyInfo.Assembly_Title + "_" + m_AssemblyName;
            FileInfo assemblyInfo = new FileInfo(AssemblyInfo.Assembly_Location);
            m_ApplicationPath = assemblyInfo.DirectoryName;
            m_ApplicationLogPath = AssemblyInfo.Assembly_Title + "_Logs";

            ConsoleLogger = new DebugConsoleControl.DebugConsoleControl(m_ApplicationName);
            
            #region Logging Declarations...
            
            ConsoleLogger.LogModuleStartup(typeof(RegisteryQuerier),
                new StackTrace(true),
                false);

            ConsoleLogger.LogMessage(new StackTrace(true),
                "REGKEY_UNINSTALL_32BIT: " + RegisteryQuerier.REGKEY_UNINSTALL_32BIT, 
                false);
            ConsoleLogger.LogMessage(new StackTrace(true), 
                "REGKEY_UNINSTALL_64BIT: " + RegisteryQuerier.REGKEY_UNINSTALL_64BIT,
                false);
            ConsoleLogger.LogMessage(new StackTrace(true), 
                "REGKEY_ARCHITECTURE: " + RegisteryQuerier.REGKEY_ARCHITECTURE + RegisteryQuerier.REGKEY_ARCHITECTURE_KEY,
                false);

            #endregion
        }

        /// <summary>
        /// Sets the "not found" state. The "unknown" path string is what later decides
        /// GameIsInstalled.
        /// </summary>
        private void Initialize()
        {
            m_GamePath = "unknown";
            m_GameLanguageCode = 0;
            m_GameLanguageName = "unknown";
            m_GameIsInstalled = false;

            m_GameName = "";
            m_GameType = GameType.none;
            m_ProductCodes = new List<ProductGuidType>();

            m_FoundProductCodes = new List<ProductGuidType>();
        }


        #endregion

        #region Methods: Internal

        internal List<ProductGuidType> ProductCodes
        {
            get { return m_FoundProductCodes; }
        }

        /// <summary>
        /// Finds the game's uninstall key in one of two ways: by matching caller-supplied product
        /// codes against key names, or by matching DisplayName when no codes were given. It then
        /// fills in the path, language and installed state. The loops stop at the first match, so
        /// any later duplicate entries are never looked at.
        /// </summary>
        private void SearchRegistryForGameByName()
        {
            /*
             *  Description of Searching Process. 
             *  
             *  This algorithm only works if the registry keys are formatted correctly by the game installer. 
             *  
             *  Algorithm Steps: 
             *  The algorithm works by gathering ALL the sub-key names within the "Secondary Key Char" and then iterating through all of those
             *  sub_key paths looking for the "DisplayName" value, which is parsed for a match to the m_GameName.
             * 
             *  If a match is found then the loop is exited and then the correct registry path is used to query for the game path and language code. 
            */

            #region Create a Loop to Query Registry 

            //The game name
            ConsoleLogger.LogMessage(new StackTrace(true), 
                "Searching For: " + m_GameName, 
                false);

            // Reset so that an empty value after the switch means nothing matched.
            m_GameUninstallProductCode = "";
            Boolean Found = false;

            #region GUID Method to Determine Path

            // When product codes are supplied, the display-name search is skipped entirely.
            if (m_ProductCodes.Count > 0)
            {
                // GetOSProcessorArchitecture only ever returns "x86" or "x64", so neither default
                // branch here can be reached.
                switch (GetOSProcessorArchitecture())
                {
                    case "x86":
                                    #region Case x86
                                    // OpenSubKey returns null when the key is missing, and
                                    // GetSubKeyNames would then throw.
                                    RegistryKey Uninstall32bitKey = Registry.LocalMachine.OpenSubKey(REGKEY_UNINSTALL_32BIT_SUBKEY);

                                    //Gathers all subkeys within the Secondary Key Charicteristics Path: Uninstall\
                                    String[] UninstallKeys32bit = Uninstall32bitKey.GetSubKeyNames();
                                    Uninstall32bitKey.Close();

                                    //Loop through the sub keys
                                    foreach (String subkey in UninstallKeys32bit)
                                    {
                                        // Search for the GUID, if found set the product code and exit the loop.
                                        
                                        // DEBUG...
                                        ConsoleLogger.LogMessage(
                                            new StackTrace(true), 
                                            "Full Key Name: " + REGKEY_UNINSTALL_32BIT_SUBKEY + subkey, 
                                            false);

                                        foreach (ProductGuidType ProductCode in m_ProductCodes)
                                        {
                                            // Only the key name is upper-cased, so a stored
                                            // ProductCode with lower-case letters never matches.
                                            if(subkey.ToUpper() == ProductCode.ProductCode)
                                            {
                                                m_GameUninstallProductCode = ProductCode.ProductCode;
                                                Found = true;
                                                
                                                ConsoleLogger.LogMessage(
                                                        new StackTrace(true), 
                                                        "Found a Valid Product Code: " + ProductCode.ProductCode, 
                                                        false);
                                                break;
                                            }
                                            
                                        }

                                        // The inner break only leaves the code loop; this flag
                                        // stops the outer key loop as well.
                                        if (Found)
                                        {
                                            break;
                                        } 
                                                                                                    
                                    }

                                    if (!Found)
                                    {
                                        //No Valid Product Codes Found: 
                                        ConsoleLogger.LogMessage(new StackTrace(true), 
                                            "No Valid Product Code(s) Found: ", 
                                            false);
                                    }
                                    break;
                                    #endregion


                    case "x64":
                                    #region Case x64
                                    // On x64 only the Wow6432Node view is searched, which is where
                                    // 32-bit installers register.
                                    RegistryKey Uninstall64bitKey = Registry.LocalMachine.OpenSubKey(REGKEY_UNINSTALL_64BIT_SUBKEY);

                                    //Gathers all subkeys within the Secondary Key Charicteristics Path: Uninstall\
                                    String[] UninstallKeys64bit = Uninstall64bitKey.GetSubKeyNames();
                                    Uninstall64bitKey.Close();

                                    //Loop through the sub keys
                                    foreach (String subkey in UninstallKeys64bit)
                                    {
                                        // DEBUG...
                                        ConsoleLogger.LogMessage(
                                            new StackTrace(true), 
                                            "Full Key Name: " + REGKEY_UNINSTALL_64BIT_SUBKEY + subkey, 
                                            false);

                                        foreach (ProductGuidType ProductCode in m_ProductCodes)
                                        {
                                            if (subkey.ToUpper() == ProductCode.ProductCode)
                                            {
                                                m_GameUninstallProductCode = ProductCode.ProductCode;
                                                Found = true;
                                                
                                                ConsoleLogger.LogMessage(
                                                    new StackTrace(true),  
                                                    "Found a Valid Product Code: " + ProductCode.ProductCode, 
                                                    false);
                                                break;
                                            }
                                        }

                                        if (Found)
                                        {
                                            break;
                                        }

                                    }

                                    if(!Found)
                                    {
                                        //No Valid Product Codes Found: 
                                        ConsoleLogger.LogMessage(new StackTrace(true), 
                                            "No Valid Product Code(s) Found: ", 
                                            false);
                                    }
                                    break;
                                    #endregion


                    default:

                                    //An error occured return and pass a N/A value for the game path.
                                    //Pass error code in result X to level above
                                    m_GameUninstallProductCode = "";
                                    break;
                }
            }

            #endregion
            else
            {
                #region String Method to Determin Path.
                //
                // This method only applies to EA Games, where the registry is clean.
                //
                
                switch (GetOSProcessorArchitecture())
                {
                    #region Start Case x86
                    // No catch covers this OpenSubKey, so a missing key throws out of the search.
                    case "x86":
                        // 32bit Area of the Registry..
                        RegistryKey Uninstall32bitKey = Registry.LocalMachine.OpenSubKey(REGKEY_UNINSTALL_32BIT_SUBKEY);

                        //Gathers all subkeys within the Secondary Key Charicteristics Path: Uninstall\
                        String[] UninstallKeys32bit = Uninstall32bitKey.GetSubKeyNames();
                        Uninstall32bitKey.Close();

                        //Loop through the sub keys
                        foreach (String subkey in UninstallKeys32bit)
                        {
                            // Points to the sub directory to query the ProductCode.
                            RegistryKey UninstallEntryKey = Registry.LocalMachine.OpenSubKey(
                                REGKEY_UNINSTALL_32BIT_SUBKEY + "\\" + subkey);

                            // UninstallEntryKey can be null if the subkey disappears or cannot be opened.
                            // GetValue on it is outside the try and would throw.
                            ConsoleLogger.LogMessage(new StackTrace(true), "tmpKey: " + UninstallEntryKey, false);

                            //Find the DisplayName in the sub directory.
                            String DisplayName = (String)UninstallEntryKey.GetValue("DisplayName");
                            UninstallEntryKey.Close();

                            ConsoleLogger.LogMessage(new StackTrace(true), "tmpKey (DisplayName): " + DisplayName, false);
                            // This is where we parse for the Sims2/Sims3/Sims2U name

                            try
                            {
                                //unicode characters `™` and `®`
                                String trademark = "\u2122";
                                String registered = "\u00AE";



                                //Removing registered and trademark characters to deal with version discrepencies in game names from install.
                                if ((DisplayName.Replace(trademark, "").Replace(registered, "")) == m_GameName)
                                {
                                    //Found a Match m_GameUninstallProductCode holds the keyValue... DEBUG to Confirm Same Result
                                    ConsoleLogger.LogMessage(new StackTrace(true), "Found: " + DisplayName, false);
                                    // The subkey name is the "{ABC}" product code. The braces
                                    // are kept here because the later path lookups append this
                                    // value to the same prefix.
                                    m_GameUninstallProductCode = subkey;

                                    // Now we strip off the '{' '}' characters...AND add it to our list...
                                    String UnbracedCode = m_GameUninstallProductCode.Replace("{","").Replace("}","");
                                    // The found list stores the code without braces, unlike
                                    // m_GameUninstallProductCode. Example: "{ABC}" is stored as
                                    // "ABC".
                                    m_FoundProductCodes.Add(new ProductGuidType(UnbracedCode));



                                    ConsoleLogger.LogMessage(new StackTrace(true), "GAME_UNINSTALL_PRODUCT_CODE: " +
                                    m_GameUninstallProductCode, false);
                                    Found = true;
                                }
                                else
                                {
                                    ConsoleLogger.LogMessage(new StackTrace(true), "Not Found: " + DisplayName, false);
                                }
                                
                            }
                            catch{}

                            // The empty catch treats a null DisplayName (entries without one) as
                            // "no match" and moves on to the next key.
                            if (Found)
                            {
                                break;
                            }

                        }

                        if (!Found)
                        {
                            //An error occured return and pass a N/A value for the game path.
                            //Pass error code in result X to level above
                            ConsoleLogger.LogMessage(new StackTrace(true), "No Valid Product Code(s) Found: ", false);
                        }
                        break;
                    #endregion

                    #region Start Case x64
                    case "x64":
                        RegistryKey Uninstall64bitKey = Registry.LocalMachine.OpenSubKey(REGKEY_UNINSTALL_64BIT_SUBKEY);

                        //Gathers all subkeys within the Secondary Key Charicteristics Path: Uninstall\
                        String[] UninstallKeys64bit = Uninstall64bitKey.GetSubKeyNames();
                        Uninstall64bitKey.Close();

                        //Loop through the sub keys
                        foreach (String subkey in UninstallKeys64bit)
                        {
                            // Points to the sub directory to query the ProductCode.
                            RegistryKey UninstallEntryKey = Registry.LocalMachine.OpenSubKey(
                                REGKEY_UNINSTALL_64BIT_SUBKEY + "\\" + subkey);

                            ConsoleLogger.LogMessage(new StackTrace(true), "tmpKey: " + UninstallEntryKey, false);

                            //Find the DisplayName in the sub directory.
                            String DisplayName = (String)UninstallEntryKey.GetValue("DisplayName");
                            UninstallEntryKey.Close();
                            
                            ConsoleLogger.LogMessage(new StackTrace(true), "tmpKey (DisplayName): " + DisplayName, false);

                            // This is where we parse for the Sims2/Sims3/Sims2U name

                            try
                            {
                                //unicode characters `™` and `®`
                                String trademark = "\u2122";
                                String registered = "\u00AE";



                                //Removing registered and trademark characters to deal with version discrepencies in game names from install.
                                if ((DisplayName.Replace(trademark, "").Replace(registered, "")) == m_GameName)
                                {
                                    //Found a Match m_GameUninstallProductCode holds the keyValue... DEBUG to Confirm Same Result
                                    ConsoleLogger.LogMessage(new StackTrace(true), "Found: " + DisplayName, false);
                                    m_GameUninstallProductCode = subkey;

                                    // Now we strip off the '{' '}' characters...AND add it to our list...
                                    String UnbracedCode = m_GameUninstallProductCode.Replace("{","").Replace("}","");
                                    m_FoundProductCodes.Add(new ProductGuidType(UnbracedCode));


                                    ConsoleLogger.LogMessage(new StackTrace(true), "GAME_UNINSTALL_PRODUCT_CODE: " +
                                        m_GameUninstallProductCode, false);

                                    Found = true;
                                }
                                else
                                {
                                    ConsoleLogger.LogMessage(new StackTrace(true), "Not Found: " + DisplayName, false);
                                }

                            }
                            catch{}

                            if (Found)
                            {
                                break;
                            }

                        }

                        if (!Found)
                        {
                            //An error occured return and pass a N/A value for the game path.
                            //Pass error code in result X to level above
                            ConsoleLogger.LogMessage(new StackTrace(true), "No Valid Product Code(s) Found: ", false);
                        }
                        break;
                    #endregion

                    default:
                        //An error occured return and pass a N/A value for the game path.
                        //Pass error code in result X to level above
                        m_GameUninstallProductCode = "";
                        break;
                }

                #endregion
            }
            #endregion
            

            //Should exit either from finding our game, or reaching the end of the key list...
            if (m_GameUninstallProductCode != "")
            {
                //ProductCode Must be valid if game path then found.
                m_GamePath = GetGamePathFromRegistry();
                // The enum value is narrowed to UInt16 for storage. Enum.GetName then returns null
                // for a code with no named member.
                m_GameLanguageCode = (UInt16)GetGameLanguageCodeFromRegistry();
                m_GameLanguageName = Enum.GetName(typeof(S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID), m_GameLanguageCode);

                ConsoleLogger.LogMessage(new StackTrace(true), "Game Path: " + m_GamePath, false);
                ConsoleLogger.LogMessage(new StackTrace(true), "Language Code: " + m_GameLanguageCode, false);
                ConsoleLogger.LogMessage(new StackTrace(true), "Game Language: " + m_GameLanguageName, false);

                // The install state depends only on the path differing from "unknown". A null path
                // or "Not Available" still counts as installed.
                if (m_GamePath != "unknown")
                {
                    m_GameIsInstalled = true;
                }
                else
                {
                    m_GameIsInstalled = false;
                }
            }
            else
            {
                //An error occured
                ConsoleLogger.LogMessage(new StackTrace(true), "GAME UNINSTALL PRODUCT CODE: not found", false);
                // The not-found branch always leaves GameIsInstalled false; the check below can
                // never be true.
                m_GamePath = "unknown";
                m_GameLanguageCode = 0;
                m_GameLanguageName = Enum.GetName(typeof(S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID), m_GameLanguageCode);
                if (m_GamePath != "unknown")
                {
                    m_GameIsInstalled = true;
                }
                else
                {
                    m_GameIsInstalled = false;
                }
            }

        }

        /// <summary>
        /// Reads the install path for the current product code. Sims2 and Sims3 are read from
        /// different value names, and any other game type throws.
        /// </summary>
        private String GetGamePathFromRegistry()
        {
            #region Possible Error Input
            // Only the product code is appended here, so the braces kept on it must match the real
            // key name.
            switch (m_GameType)
            {
                case GameType.Sims2:
                    switch (GetOSProcessorArchitecture())
                    {
                        // A missing value makes the "as string" cast null, and the path stays
                        // null, as for Sims3.
                        case "x86":
                            // UninstallString: C:\Program Files (x86)\Electronic Arts\The Sims 2\EAUninstall.exe

                            return (Registry.GetValue(REGKEY_UNINSTALL_32BIT 
                                + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY_SIMS2, false) as string)
                                ?.Replace("\\EAUninstall.exe", "");
                            
                        case "x64":
                            // UninstallString: C:\Program Files (x86)\Electronic Arts\The Sims 2\EAUninstall.exe

                            return (Registry.GetValue(REGKEY_UNINSTALL_64BIT 
                                + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY_SIMS2, false) as string)
                                ?.Replace("\\EAUninstall.exe", "");

                        // Unreachable, because GetOSProcessorArchitecture maps every non-x86 value
                        // to "x64".
                        case "AMD64":
                            // UninstallString: C:\Program Files (x86)\Electronic Arts\The Sims 2\EAUninstall.exe
                            
                            return (Registry.GetValue(REGKEY_UNINSTALL_64BIT 
                                + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY_SIMS2, false) as string)
                                ?.Replace("\\EAUninstall.exe", "");
                        
                        default:
                            //An error occured return and pass a N/A value for the game path.
                            //Pass error code in result X to level above
                            return "Not Available";
                    }

                case GameType.Sims3:

                    switch (GetOSProcessorArchitecture())
                    {
                        case "x86":
                            
                            // A missing InstallLocation yields null here, not "unknown", so the
                            // game still counts as installed.
                            return Registry.GetValue(REGKEY_UNINSTALL_32BIT + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY, false) as String;
                        case "x64":

                            return Registry.GetValue(REGKEY_UNINSTALL_64BIT + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY, false) as String;
                        case "AMD64":
                           
                            return Registry.GetValue(REGKEY_UNINSTALL_64BIT + m_GameUninstallProductCode, REGKEY_INSTALLLOCATIONKEY, false) as String;

                        default:
                            //An error occured return and pass a N/A value for the game path.
                            //Pass error code in result X to level above
                            return "Not Available";
                    }
            }

            // Only reached for game types other than Sims2 and Sims3, since both switches above
            // return on every branch.
            throw new NotSupportedException("Passing a GameType other than Sims2/Sims3 for Registery Query is unsupported.");

            #endregion
        }

        /// <summary>
        /// Converts the Sims2 Registry Langauge id to the Installer Language Id since Sims2 uses it's own ISO implementation.
        /// </summary>
        /// <param name="langcode"></param>
        /// <returns></returns>
        private S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID Sims2LanguageToInstallerLanguage(UInt16 langcode)
        {
            // Sims2 stores its own small index numbers, not LCIDs. Unmapped or unsupported
            // languages (Hungarian, Chinese, Japanese, 2, 15, 17 and any other value) fall back to
            // ENG_US.
            switch(langcode)
            {
                case (1): //English
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.English;

                case (2):
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (3): //French
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.French;

                case (4): //German
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.German;
                
                case (5): //Italian
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Italian;

                case (6): //Spanish
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Spanish;

                case (7): //Dutch
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Dutch;

                case (8): //Danish
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Danish;

                case (9): //Swedish
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Swedish;

                case (10): //Norwegian
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Norwegian;
                    
                case (11): //Finnish
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Finnish;

                case (12): //Hungarian
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case(13): //Russian
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Russian;
                    
                case (14): //Portuguese
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Standard_Portuguese;

                case (15):
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (16): //Polish
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Polish;
                case (17):
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (18): //CHS: Simplified Chineese
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (19): //JPN: Japanese
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (20): //CHT: Traditional Chineese
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;

                case (26): // CZE: Czech
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.Czech;


                default: //English
                    return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;
            }
        }

        /// <summary>
        /// The result is an installer language id. For Sims3 the registry value is cast directly,
        /// so a value with no enum member passes through unnamed.
        /// </summary>
        private S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID GetGameLanguageCodeFromRegistry()
        {
            #region Possible Error Input
            switch (m_GameType)
            {
                case GameType.Sims2:
                    switch (GetOSProcessorArchitecture())
                    {
                        case "x86":
                            // Example: with m_GameName "The Sims 2", the path read is "...\EA
                            // GAMES\The Sims 2\1.0\". Convert.ToUInt16 of false is 0 when the
                            // value is missing, which the default case maps to ENG_US.
                            return Sims2LanguageToInstallerLanguage(
                                Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_32BIT_SIMS2_LANGUAGE 
                                + m_GameName + "\\1.0\\", REGKEY_LANGUAGEKEY, false))
                                );
                        
                        case "x64":
                            return Sims2LanguageToInstallerLanguage(
                                Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_64BIT_SIMS2_LANGUAGE 
                                + m_GameName + "\\1.0\\", REGKEY_LANGUAGEKEY, false))
                                );
                        
                        case "AMD64":
                            return Sims2LanguageToInstallerLanguage(
                                Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_64BIT_SIMS2_LANGUAGE
                                + m_GameName + "\\1.0\\", REGKEY_LANGUAGEKEY, false))
                                );
                        
                        default:
                            //An error occured return and pass a N/A value for the game path.
                            //Pass error code in result X to level above
                            return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;
                    }

                case GameType.Sims3:

                    switch (GetOSProcessorArchitecture())
                    {
                        case "x86":
                            // Convert.ToUInt16 throws OverflowException for a registry value above
                            // 65535 or below 0.
                            return (S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID)Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_32BIT + m_GameUninstallProductCode, REGKEY_LANGUAGEKEY, false));
                        
                        case "x64":
                            return (S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID)Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_64BIT + m_GameUninstallProductCode, REGKEY_LANGUAGEKEY, false));
                        
                        case "AMD64":
                            return (S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID)Convert.ToUInt16(Registry.GetValue(REGKEY_UNINSTALL_64BIT + m_GameUninstallProductCode, REGKEY_LANGUAGEKEY, false));
                        
                        default:
                            return S3PIWrapper.ResourceDataParser.INSTALLER_LANG_ID.ENG_US;
                    }

                // Any game type other than Sims2 or Sims3, including "all", throws here; this runs
                // only after a product code has been found.
                default:
                    throw new NotSupportedException("Passing a GameType other than Sims2/Sims3 for Registery Query is unsupported.");
            }
            #endregion           
        }
    
        /// <summary>
        /// Reads PROCESSOR_ARCHITECTURE from the machine environment and reduces it to "x86" or
        /// "x64". Any value other than "x86", including a missing one that defaults to "x86" only
        /// when the key exists, maps to "x64".
        /// </summary>
        private String GetOSProcessorArchitecture()
        {
            //Obtaining the processor architecture SUPER API casting method: 

            String Architecture = (String)Registry.GetValue(REGKEY_ARCHITECTURE, REGKEY_ARCHITECTURE_KEY, "x86");

            ConsoleLogger.LogMessage(new StackTrace(true), "Found Architecture: " + Architecture, false);

            //Returns x86 or AMD64. If it is not "x86" we must be on a x64 proc architecture.

            if(Architecture == "x86")
            {
                return "x86";
            }
            else
            {
                return "x64";
            }

        }
        #endregion

        #region Properties

        public string GamePath
        {
            get
            {
                return m_GamePath;
            }
            internal set
            {
                m_GamePath = value;
            }
        }

        public UInt16 GameLanguageCode
        {
            get
            {
                return m_GameLanguageCode;
            }
            internal set
            {
                m_GameLanguageCode = value;
            }
        }

        public String GameLanguageName
        {
            get 
            { 
                return m_GameLanguageName;
            }
            internal set
            { 
                m_GameLanguageName = value;
            }
        }

        public bool GameIsInstalled
        { 
            get
            {
                return m_GameIsInstalled; 
            }
            internal set
            { 
                m_GameIsInstalled = value;
            }
        }

        #endregion
    }

}
