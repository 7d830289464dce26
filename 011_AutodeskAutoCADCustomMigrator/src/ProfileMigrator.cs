/*
 * Migrates a user's profile settings from a source product to a destination product by following
 * rules read from an XML migration definitions file. Migrate must run first. It stores both
 * products and the logger, deserializes the definitions file and writes log headers. It also backs
 * up the destination's unnamed default profile when no backup exists, and fills both products'
 * environment-variable tables with their folder locations. Finally it walks the source registry
 * (or the source export file) with RegValidator, which picks one action per entry from the rules.
 * During that walk the callbacks read the fields Migrate set: GetDefaultEntry, GetDefaultFromFile
 * and TranslateFilePath use the product tables and the first AppProfile.
 */
using System.Xml.Serialization;
using System.IO;
using System;
using Microsoft.Win32;
using System.Text;
using Autodesk.AutoCAD.CustomMigrator.CausticMigratorInfo;
using Autodesk.AutoCAD.CustomMigrator.Log;
using Autodesk.AutoCAD.CustomMigrator.Util;
using System.Runtime.Versioning;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Specifies a single profile to be managed
    /// </summary>
    public class ProfileMigrator
    {
        public bool MigrateToFile;

        /// <summary>
        /// Assigned at the start of Migrate, so it is null until Migrate has been called.
        /// </summary>
        public IFileLog Logger { get; private set; }

        /*
         * Specifies the destination application product to migrate to.
         */
        ProductInfo m_destProdInfo;
        /*
         * Specifies the source application product to migrate from.
         */
        ProductInfo m_srcProdInfo;

        /*
         * Specifies the migrator xml definitions file (transrule.xml)
         */
        string m_MigrationFileName;
        /// <summary>
        /// Specifies the profile name of the profile to manage
        /// </summary>
        public string ProfileName = "";

        // old profile
        MigrationAppProfile m_SrcProfile;

        /*
         * Specifies the current migration app profile.
         */
        MigrationAppProfile m_DestProfile;

        /// <summary>
        /// Specifies the localized resource strings.
        /// </summary>
        internal static AdMigratorResources LocalResources = new AdMigratorResources();

        /// <summary>
        /// Null until Migrate runs. Migrate then sets it to a new, empty MigrationAppProfile.
        /// </summary>
        public MigrationAppProfile SrcProfile { get => m_SrcProfile; }

        /// <summary>
        /// Null until Migrate runs. Migrate then sets it to the first AppProfile of the definitions
        /// file, whose TransRule list drives RegValidator and GetDefaultFromFile.
        /// </summary>
        public MigrationAppProfile DestProfile { get => m_DestProfile; }
        /// <summary>
        /// Backed by includeNetworkedFiles, which starts out true.
        /// </summary>
        public bool IncludeNetworkedFiles
        {
            get { return includeNetworkedFiles; }
            set { includeNetworkedFiles = value; }
        }

        //==================================================================================
        public string SourceExpand(String sVal)
        {
            // Returns null, not the input, when the source product has no variable table, so
            // callers must handle a null result.
            if (m_srcProdInfo.EnvVars != null)
            {
                return m_srcProdInfo.EnvVars.Expand(sVal);
            }
            return null;
        }
        // wraps an env var with %'s if the value can be found in the environment variables table
        public string SourceEncode(String sValue)
        {
            // Returns null, not the input, when the source product has no variable table.
            if (m_srcProdInfo.EnvVars != null)
            {
                return m_srcProdInfo.EnvVars.Encode(sValue);
            }
            return null;
        }
        /// <summary>
        /// Same as SourceExpand, but uses the destination product's table, which Migrate fills with
        /// the destination folders and the definitions file's EnvVar entries.
        /// </summary>
        public string TargetExpand(String sVal)
        {
            if (m_destProdInfo.EnvVars != null)
            {
                return m_destProdInfo.EnvVars.Expand(sVal);
            }
            return null;
        }
        // wraps an env var with %'s if the value can be found in the environment variables table
        public string TargetEncode(String sValue)
        {
            // Returns null, not the input, when the destination product has no variable table.
            if (m_destProdInfo.EnvVars != null)
            {
                return m_destProdInfo.EnvVars.Encode(sValue);
            }
            return null;
        }
        /// <summary>
        /// The three Will* flags start as true in the constructor and are not read in this class.
        /// </summary>
        public bool WillMigrateTemplateFiles { get; set; }
        public bool WillMigratePlotFiles { get; set; }
        public bool WillMigrateShapeFiles { get; set; }

        /// <summary>
        /// Re-bases a source path onto the destination: the source table encodes it into variable
        /// form, then the destination table expands it. If the source InstallFolder is A\ and the
        /// destination's is B\, and Encode turns "A\fonts" into "%InstallFolder%fonts", the result
        /// is "B\fonts".
        /// </summary>
        public string TranslateFilePath(String srcPath)
        {
            // Migrate clears this flag only around the default-profile backup copy, so paths
            // copied there keep their original text.
            if (!m_bTranslateFilePath)
            {
                return srcPath;
            }
            // The null check comes after the flag check, so a null path returns null in both
            // branches.
            if (srcPath == null)
            {
                return null;
            }
            // Unlike SourceEncode/TargetExpand, this dereferences both EnvVars tables directly, so
            // both must exist whenever translation is on.
            string sRegVariant = m_srcProdInfo.EnvVars.Encode(srcPath);
            return m_destProdInfo.EnvVars.Expand(sRegVariant);
        }

        /// <summary>
        /// Only stores the definitions file path; the file is not opened until Migrate deserializes
        /// it.
        /// </summary>
        public ProfileMigrator(String MigrationFileName)
        {
            m_MigrationFileName = MigrationFileName;

            WillMigrateTemplateFiles = true;
            WillMigratePlotFiles = true;
            WillMigrateShapeFiles = true;
        }

        //==================================================================================
        /// <summary>
        /// Returns the Target product information.
        /// </summary>
        public ProductInfo DestProdInfo
        {
            // Null until Migrate assigns the destination product.
            get { return m_destProdInfo; }
        }
        /// <summary>
        /// Returns the Source product information.
        /// </summary>
        public ProductInfo SrcProdInfo
        {
            // Null until Migrate assigns the source product.
            get { return m_srcProdInfo; }
        }
        //==================================================================================

        private bool includeNetworkedFiles = true;

        /// <summary>
        /// True at all times except during the CreateBackup call in Migrate.
        /// </summary>
        private bool m_bTranslateFilePath = true;

        //==================================================================================
        //==================================================================================
        internal enum FileFormat
        {
            kUnknown = -1,
            kR12_dxf = 1,
            kR13_dwg = 4,
            kR13_dxf = 5,
            kR14_dwg = 8,
            kR14_dxf = 9,
            k2000_dwg = 12,
            k2000_dxf = 13,
            k2000_Template = 14,
            k2000_Standard = 15,
            k2000_xml = 16,
            k2004_dwg = 24,
            k2004_dxf = 25,
            k2004_Template = 26,
            k2004_Standard = 27,
            k2007_dwg = 36,
            k2007_dxf = 37,
            k2007_Template = 38,
            k2007_Standard = 39,
            k2010_dwg = 48,
            k2010_dxf = 49,
            k2010_Template = 50,
            k2010_Standard = 51,
            k2013_dwg = 60,
            k2013_dxf = 61,
            k2013_Template = 62,
            k2013_Standard = 63,
            k2018_dwg = 64,
            k2018_dxf = 65,
            k2018_Template = 66,
            k2018_Standard = 67,
            /// <summary>
            /// An alias, so kNative and k2018_dwg share the value 64.
            /// </summary>
            kNative = k2018_dwg
        }
        //==================================================================================
        public bool Migrate(ProductInfo srcInfo, ProductInfo destProd, string DestRootKey, IFileLog logger)
        {
            // Fields are set before anything else because the walker callbacks below
            // (RegValidator, GetDefaultEntry, TranslateFilePath) read them through the Caller
            // argument.
            Logger = logger;

            m_destProdInfo = destProd;
            m_srcProdInfo = srcInfo;

            string sTemp;
            string sDestProduct = m_destProdInfo.m_product;

            // get the new products to migrate to name
            RegistryKey destKey = Registry.LocalMachine.OpenSubKey(DestRootKey);
            // The destination root key and its ProductName value must exist under HKLM; OpenSubKey
            // returns null for a missing key and the ToString call would then throw.
            string sNewProduct = destKey.GetValue("ProductName").ToString();
            destKey.Close();

            // use the new products .xml file to drive the migration
            XmlSerializer x = new XmlSerializer(typeof(Migration));
            // A missing or unreadable file throws here, outside the try, so only deserialization
            // errors become a logged false result.
            StreamReader reader = new StreamReader(m_MigrationFileName);

            // Migration var set to deserialized values
            Migration Migration;
            try
            {
                // XmlSerializer reports malformed XML or XML that does not match the Migration
                // shape as InvalidOperationException. That case is logged, and Migrate returns
                // false before any registry or file work.
                Migration = (Migration)x.Deserialize(reader);
            }
            catch (InvalidOperationException ex)
            {
                sTemp = string.Format(LocalResources.GetString("ERROR_XML_SYNTAX_ERROR"), m_MigrationFileName, ex.Message);
                Logger.Log2File(sTemp);
                Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, sTemp);
                return false;
            }

            // log migration Args
            sTemp = LocalResources.GetString("LOG_HEADER0");
            // Format arguments, in order: destination product name, source product name, current
            // time, this assembly's file version, the definitions file path, and the FileVersion
            // declared inside that file.
            sTemp = string.Format(sTemp,
                                          sNewProduct,
                                          m_srcProdInfo.m_productName,
                                          DateTime.Now,
                                          MigUtil.GetExecutingAssemblyFileVersion(),
                                          m_MigrationFileName,
                                          Migration.FileVersion);
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);

            // Machine migration type marks a file-based side, so the header reads as import when
            // the source is Machine and as export when the destination is Machine. The source test
            // comes first, so it wins when both sides are Machine.
            if (m_srcProdInfo.m_migrationType == ProductInfo.MigrationType.Machine)
                sTemp = LocalResources.GetString("LOG_HEADER1_IMPORT");
            else if (m_destProdInfo.m_migrationType == ProductInfo.MigrationType.Machine)
                sTemp = LocalResources.GetString("LOG_HEADER1_EXPORT");
            else
                sTemp = LocalResources.GetString("LOG_HEADER1");


            // Formatted with the destination's m_product, which can differ from the registry
            // ProductName used in the other headers.
            sTemp = string.Format(sTemp, sDestProduct);
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);

            // LT destinations get no default-profile message at all.
            if (!m_destProdInfo.isLT)
            {
                sTemp = LocalResources.GetString("LOG_HEADER2");
                sTemp = string.Format(sTemp, sNewProduct, LocalResources.GetString("UNNAMED_PROFILE"));

                VerticalMigratorManager verticalMigratorManager = VerticalMigratorManager.GetManager();
                // A vertical migrator can replace the message: it receives the text in Args[0] and
                // may rewrite it. A null result empties sTemp, which suppresses the log below,
                // while a failed call (bOK false) keeps the default text.
                if (verticalMigratorManager.IsVerticalMigration)
                {
                    object[] Args = new object[1] { sTemp };
                    bool bOK = verticalMigratorManager.CallVerticalMigration("MessageForUserToResetDefaultProfile", Args);
                    if (bOK)
                    {
                        if (Args[0] == null)
                            sTemp = string.Empty;
                        else
                            sTemp = (string)Args[0];
                    }
                }

                // Empty text is skipped so no blank line reaches either log.
                if (!string.IsNullOrEmpty(sTemp))
                {
                    Logger.Log2File(sTemp);
                    Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                }

            }

            // Always logged, whether or not the default-profile message above was.
            sTemp = LocalResources.GetString("LOG_HEADER3");
            sTemp = string.Format(sTemp, sNewProduct);
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);

            // walker over the old registry values
            RegWalker regWalker = new RegWalker(m_srcProdInfo, m_destProdInfo);
            // is a default profile present?
            string sUnnamed = LocalResources.GetString("UNNAMED_PROFILE");
            // With product name P and unnamed label U this builds "<<P U>>", and sKey becomes
            // "\Profiles\<<P U>>".
            string sProfileName = "<<" + sNewProduct + " " + sUnnamed + ">>";
            string sKey = "\\Profiles\\" + sProfileName;
            // Looks in HKCU. DestRootKey is an HKLM path, so StripWOWFromCURegKey adjusts it
            // before the lookup.
            RegistryKey profileKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(DestRootKey) + sKey);
            // The backup is made only when the named copy does not yet exist, so a backup from an
            // earlier run is never overwritten.
            if (profileKey == null)
            {
                sTemp = string.Format(LocalResources.GetString("STATUS_BACKUP"), sUnnamed,
                    sNewProduct, sUnnamed);
                Logger.Log2File(sTemp);
                Logger.LogXMLElement(LogOperation.Registry, LogCategory.GeneralInfo, sTemp);
                // The registry copy is skipped for a Machine (file) destination. The storage-file
                // backup below still runs in every case.
                if (m_destProdInfo.m_migrationType != ProductInfo.MigrationType.Machine)
                {
                    // Translation is turned off so that RegBlindCopy's copy of the unnamed profile
                    // into the named key keeps path values verbatim, then turned back on for the
                    // real migration.
                    m_bTranslateFilePath = false;
                    regWalker.CreateBackup("\\Profiles\\<<" + sUnnamed + ">>", sKey, RegBlindCopy,
                        false, this);
                    m_bTranslateFilePath = true;
                }

                // Copies the unnamed profile's storage file to the backup name when the file
                // exists and no backup file does, then records the backup file in the registry.
                var storageBackuper = new ProfileStorageBackuper();
                storageBackuper.Backup(DestProdInfo.m_regRootKey, "<<" + sUnnamed + ">>", sProfileName);
            }
            else
                profileKey.Close();
            // use the first app profile of the migration definitions
            m_DestProfile = Migration.AppProfile[0];

            // Create the SourceProfile that comes from TransRule
            m_SrcProfile = new MigrationAppProfile();

            // Scratch variable, reused for each folder that is logged and added below.
            string sFolder = "";

            // show migration info
            if (m_srcProdInfo.m_migrationType != ProductInfo.MigrationType.Machine)
            {
                sTemp = LocalResources.GetString("LOG_MIGRATE_FROM");
                Logger.Log2File(sTemp);
                Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);

                // Older source products register only RoamableRootFolder. Newer ones also register
                // InstallFolder, LocalRootFolder, AllUsersRootFolder and, when set,
                // UserProfileFolder. A Machine source skips this whole block, TempFolder included.
                if (m_srcProdInfo.IsBeforeRedDeer())
                {
                    sFolder = MigUtil.GetRoamableRootFolder(m_srcProdInfo.m_regRootKey);
                    sTemp = string.Format(LocalResources.GetString("LOG_INSTALL_DIR"), m_srcProdInfo.m_productName, sFolder);
                    Logger.Log2File(sTemp);
                    Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                    m_srcProdInfo.EnvVars.Add("RoamableRootFolder", sFolder, true);
                }
                else
                {

                    // Each folder below is logged only when it differs from the install folder,
                    // but it is added to the table in every case. The Equals test is
                    // case-sensitive.
                    string sInstallFolder = MigUtil.GetAppInstallDir(m_srcProdInfo.m_regRootKey);
                    sTemp = string.Format(LocalResources.GetString("LOG_INSTALL_DIR"), m_srcProdInfo.m_productName, sInstallFolder);
                    Logger.Log2File(sTemp);
                    Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                    m_srcProdInfo.EnvVars.Add("InstallFolder", sInstallFolder, true);

                    sFolder = MigUtil.GetLocalRootFolder(m_srcProdInfo.m_regRootKey);
                    if (!sInstallFolder.Equals(sFolder))
                    {
                        sTemp = string.Format(LocalResources.GetString("LOG_LOCALROOT_DIR"), m_srcProdInfo.m_productName, sFolder);
                        Logger.Log2File(sTemp);
                        Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                    }
                    m_srcProdInfo.EnvVars.Add("LocalRootFolder", sFolder, true);

                    sFolder = MigUtil.GetRoamableRootFolder(m_srcProdInfo.m_regRootKey);
                    if (!sInstallFolder.Equals(sFolder))
                    {
                        sTemp = string.Format(LocalResources.GetString("LOG_ROAMABLEROOT_DIR"), m_srcProdInfo.m_productName, sFolder);
                        Logger.Log2File(sTemp);
                        Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                    }
                    m_srcProdInfo.EnvVars.Add("RoamableRootFolder", sFolder, true);

                    sFolder = MigUtil.GetAllUsersFolder(m_srcProdInfo.m_regRootKey);
                    if (!sInstallFolder.Equals(sFolder))
                    {
                        sTemp = string.Format(LocalResources.GetString("LOG_ALLUSERSROOT_DIR"), m_srcProdInfo.m_productName, sFolder);
                        Logger.Log2File(sTemp);
                        Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
                    }
                    m_srcProdInfo.EnvVars.Add("AllUsersRootFolder", sFolder, true);

                    // Added only when the environment variable is set and not empty.
                    sFolder = System.Environment.GetEnvironmentVariable("USERPROFILE");
                    if (!string.IsNullOrEmpty(sFolder))
                    {
                        m_srcProdInfo.EnvVars.Add("UserProfileFolder", sFolder, true);
                    }
                }

                sFolder = MigUtil.GetTempFolder();
                // Added for both older and newer registry sources.
                m_srcProdInfo.EnvVars.Add("TempFolder", sFolder, true);
            }

            // add migration app profiles envvars to the target product class env handler
            if (m_DestProfile.EnvVar != null)
            {
                // Variables declared in the definitions file's app profile go into the destination
                // table first, before the destination folder variables below.
                foreach (var envVar in m_DestProfile.EnvVar)
                {
                    m_destProdInfo.EnvVars.Add(envVar.Name, envVar.Value, true);
                }
            }

            sTemp = LocalResources.GetString("LOG_MIGRATE_TO");
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
            sTemp = string.Format(LocalResources.GetString("LOG_INSTALL_DIR"), sNewProduct, MigUtil.GetAppInstallDir(DestRootKey));
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
            // Unlike the source side, the destination folders are logged unconditionally and have
            // no before-or-after version split.
            m_destProdInfo.EnvVars.Add("InstallFolder", MigUtil.GetAppInstallDir(DestRootKey), true);

            sFolder = MigUtil.GetLocalRootFolder(DestRootKey);
            sTemp = string.Format(LocalResources.GetString("LOG_LOCALROOT_DIR"), sNewProduct, sFolder);
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
            m_destProdInfo.EnvVars.Add("LocalRootFolder", sFolder, true);

            sTemp = string.Format(LocalResources.GetString("LOG_ROAMABLEROOT_DIR"), sNewProduct, MigUtil.GetRoamableRootFolder(DestRootKey));
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
            m_destProdInfo.EnvVars.Add("RoamableRootFolder", MigUtil.GetRoamableRootFolder(DestRootKey), true);

            sFolder = MigUtil.GetAllUsersFolder(DestRootKey);
            sTemp = string.Format(LocalResources.GetString("LOG_ALLUSERSROOT_DIR"), sNewProduct, sFolder);
            Logger.Log2File(sTemp);
            Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, sTemp);
            m_destProdInfo.EnvVars.Add("AllUsersRootFolder", sFolder, true);

            sFolder = MigUtil.GetTempFolder();
            // TempFolder is the same temp folder for both products, so paths under it map onto
            // themselves.
            m_destProdInfo.EnvVars.Add("TempFolder", sFolder, true);

            // Windows environment variable names are case-insensitive, so this reads the same
            // variable as "USERPROFILE" above.
            sFolder = System.Environment.GetEnvironmentVariable("UserProfile");
            if (!string.IsNullOrEmpty(sFolder))
            {
                m_destProdInfo.EnvVars.Add("UserProfileFolder", sFolder, true);
            }

            // RegValidator decides the action for each entry. Passing this as Caller lets the
            // static callback reach the instance fields.
            var deleg = new RegWalker.ValidateRegEntry(RegValidator);
            regWalker.Walk("\\Profiles", deleg, false, this);

            // Migrate the fixed profile general information if it exists in the source product

            string[] keysToBeMigratedInFixedProfile = new string[] { @"\FixedProfile\Editor Configuration", @"\FixedProfile\General", @"\FixedProfile\General Configuration", @"\Variables" };

            // A Machine source is an exported file, so the existence check reads entries from that
            // file instead of HKCU.
            bool isFromRegistry = SrcProdInfo.m_migrationType != ProductInfo.MigrationType.Machine;
            foreach (string keyPath in keysToBeMigratedInFixedProfile)
            {
                // Each fixed-profile key is walked only if it exists in the source. For example,
                // m_regRootKey + "\Variables" is checked before the "\Variables" walk.
                if (CheckExistence(isFromRegistry, SrcProdInfo.m_regRootKey + keyPath))
                {
                    regWalker.Walk(keyPath, deleg, true, this);
                }
            }

            return true;
        }

        /// <summary>
        /// In registry mode the full path is opened under HKCU, and the using block closes the key
        /// again. In file mode, existence means the source file has an entry for that path.
        /// </summary>
        private bool CheckExistence(bool bCheckInRegistry, string strKeyPath)
        {
            if (bCheckInRegistry)
            {
                using (var subKey = Registry.CurrentUser.OpenSubKey(strKeyPath))
                {
                    return subKey != null;
                }
            }
            else
            {
                return SrcProdInfo.GetRegEntryFromFile(strKeyPath) != null;
            }
        }

        /// <summary>
        /// Used for the default-profile backup. Values are copied as they are and keys are marked
        /// for migration; DestRootKey and Caller are ignored.
        /// </summary>
        public static RegWalker.RegEntryAction RegBlindCopy(RegEntry oRegEntry, string DestRootKey, object Caller)
        {
            if (oRegEntry.eType == RegEntry.Type.Value)
                return RegWalker.RegEntryAction.Copy;
            else
                return RegWalker.RegEntryAction.Migrate;
        }
        //==================================================================================

        //==================================================================================
        /**
         * 
         * Sorted list of Keys check for multipath values
         * 
         * @param:  Key
         * @return: Result
         */
        internal static bool IsMultiPath(RegEntry Key)
        {
            // we assume that Key points to a value, not a node name
            return (
                       Key.RegKeyMatch("General\\ACAD") ||
                       Key.RegKeyMatch("General\\Support") ||
                       Key.RegKeyMatch("General\\ColorBookLocation") ||
                       Key.RegKeyMatch("General\\ToolPalettePath") ||
                       Key.RegKeyMatch("General\\AuthorPalettePath") ||
                       Key.RegKeyMatch("General\\AVEMAPS") ||
                       Key.RegKeyMatch("General\\ACADDRV") ||
                       Key.RegKeyMatch("General\\PrinterConfigDir") ||
                       Key.RegKeyMatch("General\\PrinterStyleSheetDir") ||
                       Key.RegKeyMatch("General\\PrinterDescDir") ||
                       Key.RegKeyMatch("Variables\\TRUSTEDPATHS")
                       );
        }

        /// <summary>
        /// Case-insensitive marker, so "C:\X\Tools.BUNDLE\Contents" also counts as a bundle path.
        /// </summary>
        private const string APP_BUNDLE_SUPPORT_PATH_IDENTIFIER = ".bundle\\";

        /*
        * Check if the given path is from App bundle path or not.
        *
        * @param path Specifies the given path. 
        * @return Returns true if the path is from App bundle, otherwise false.
        */
        public bool IsAppBundleSupportPath(System.String path)
        {
            // IndexOf under the current culture, ignoring case; a null path throws.
            return (path.IndexOf(APP_BUNDLE_SUPPORT_PATH_IDENTIFIER, StringComparison.CurrentCultureIgnoreCase) == -1) ? false : true;
        }

        //==================================================================================
        /**
         * 
         * Retrieve the default value of an entry
         * 
         * @param:  Key
         * @return:
         */
        internal object GetDefaultEntry(RegEntry Key, string DestRootKey)
        {
            // Looks first for the value in the destination's default profile under HKCU, and falls
            // back to built-in defaults only when nothing is found.
            object rsltVal = null;
            // Any failure in the lookup, such as a missing HKLM key or ProductName, is swallowed
            // and leads to the built-in defaults.
            try
            {
                string sUnnamed = LocalResources.GetString("UNNAMED_PROFILE");
                // get sub key of default profile

                // open the Autodesk key
                RegistryKey destKey = Registry.LocalMachine.OpenSubKey(DestRootKey);
                string sNewProduct = destKey.GetValue("ProductName").ToString();
                destKey.Close();

                // Same "<<P U>>" naming as in Migrate, but built on DestRootKey, an HKLM-style
                // path, which StripWOWFromCURegKey adjusts before the HKCU lookup.
                string sLMKey = DestRootKey + "\\Profiles\\<<" + sNewProduct + " " + sUnnamed + ">>";

                // get the value that we are looking for
                string sVal = Key.NodeName.Substring(Key.NodeName.LastIndexOf("\\", StringComparison.Ordinal) + 1);
                // is there a nested profile in our way here?
                int iPos = sVal.IndexOf("\\", StringComparison.Ordinal);
                if (iPos > 0)
                {
                    // descend into the nested key
                    sLMKey = sLMKey + "\\" + sVal.Substring(0, iPos);
                    sVal = sVal.Substring(iPos + 1);
                }

                // The value name is the last segment of NodeName: "…\General\ACAD" reads value
                // "ACAD" from the default profile key.
                RegistryKey ThisKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(sLMKey));
                if (ThisKey != null)
                {
                    rsltVal = ThisKey.GetValue(sVal);
                    ThisKey.Close();
                }
            }
            catch (Exception)
            {
            }
            // if no value was found, then get the default value out of the migration TransRule.xml file for the new product name
            if (rsltVal == null)
            {
                // ACAD and Support share one built-in default search path.
                if (Key.RegKeyMatch("General\\ACAD") || Key.RegKeyMatch("General\\Support"))
                {
                    // build default Autodesk Support Path
                    string sPath = "%RoamableRootFolder%support;";
                    // With RoamableRootFolder R\ and InstallFolder I\ this yields
                    // "R\support;I\support;I\support\<lang>;I\fonts;I\help;", then the items
                    // below.
                    sPath += "%InstallFolder%support;";
                    sPath += "%InstallFolder%support\\" + MigUtil.GetProductLanguageFolder() + ";";
                    sPath += "%InstallFolder%fonts;";
                    sPath += "%InstallFolder%help;";
                    // The express entry depends on whether the source product is LT, not the
                    // destination.
                    if (!m_srcProdInfo.isLT)
                        sPath += "%InstallFolder%express;";
                    // include the color folder in the list of Support folders, if the folder exists
                    string sColorFolder = m_destProdInfo.EnvVars.Expand("%InstallFolder%support\\color");
                    // The color folder is added only if it exists on disk, and is already expanded
                    // when appended.
                    if (Directory.Exists(sColorFolder))
                        sPath += sColorFolder + ";";
                    // Support paths and ColorBookLocation come back expanded. ToolPalettePath and
                    // AuthorPalettePath come back with %RoamableRootFolder% still in them.
                    return m_destProdInfo.EnvVars.Expand(sPath);
                }
                else if (Key.RegKeyMatch("General\\ColorBookLocation"))
                    return m_destProdInfo.EnvVars.Expand("%InstallFolder%support\\color");
                else if (Key.RegKeyMatch("General\\ToolPalettePath"))
                    return "%RoamableRootFolder%Support\\ToolPalette";
                else if (Key.RegKeyMatch("General\\AuthorPalettePath"))
                    return "%RoamableRootFolder%Support\\AuthorPalette";
                else if (Key.RegKeyMatch("General\\PrinterConfigDir"))
                {
                    // A DefaultLocation in the definitions file takes precedence over the built-in
                    // printer folder.
                    object from = GetDefaultFromFile("General\\PrinterConfigDir");
                    if (from != null)
                        return from;
                    return "%RoamableRootFolder%Plotters";
                }
                else if (Key.RegKeyMatch("General\\PrinterStyleSheetDir"))
                {
                    object from = GetDefaultFromFile("General\\PrinterStyleSheetDir");
                    if (from != null)
                        return from;
                    return "%RoamableRootFolder%Plotters\\Plot Styles";
                }
                else if (Key.RegKeyMatch("General\\PrinterDescDir"))
                {
                    object from = GetDefaultFromFile("General\\PrinterDescDir");
                    if (from != null)
                        return from;
                    return "%RoamableRootFolder%Plotters\\PMP Files";
                }
                else
                    return null;
            }
            else
                return rsltVal;
        }
        //==================================================================================
        internal string GetDefaultFromFile(string strRegKey)
        {
            // Returns null before Migrate has set DestProfile, or when the profile has no rules.
            if (DestProfile == null || DestProfile.TransRule == null)
            {
                return null;
            }
            for (int j = 0; j < DestProfile.TransRule.Length; j++)
            {
                MigrationAppProfileTransRule Rule = DestProfile.TransRule[j];
                // Uses exact, case-insensitive equality with SrcRegKey, not RegKeyMatch. The first
                // rule that matches and has a DefaultLocation wins.
                if (Rule.DefaultLocation != null && strRegKey.Equals(Rule.SrcRegKey, StringComparison.CurrentCultureIgnoreCase))
                {
                    return Rule.DefaultLocation;
                }
            }
            return null;
        }
        //==================================================================================
        /**
         * 
         * Validate the given Registry entry
         * 
         * @param:  Key
         * @return: Does the given Registry entry exists or not
         */
        public static RegWalker.RegEntryAction RegValidator(RegEntry oRegEntry, string DestRootKey, object Caller)
        {
            // Caller must be the ProfileMigrator passed to Walk; the cast throws for anything
            // else.
            var migProfileMigrator = (ProfileMigrator)Caller;

            var srcProductInfo = migProfileMigrator.m_srcProdInfo;
            // Rules are checked in file order and the first matching rule decides the action. Only
            // entries that no rule matches reach the path checks after the loop.
            foreach (MigrationAppProfileTransRule Rule in migProfileMigrator.m_DestProfile.TransRule)
            {
                // An entry with no node name leaves the rule loop at once and goes straight to the
                // checks after the loop.
                if (oRegEntry.NodeName == null || oRegEntry.NodeName.Length == 0)
                    break;

                if (oRegEntry.RegKeyMatch(Rule.SrcRegKey))
                {
                    switch (Rule.Action)
                    {
                        case MigrationAppProfileTransRuleAction.Migrate:
                            return RegWalker.RegEntryAction.Migrate;

                        case MigrationAppProfileTransRuleAction.ForceMigrate:
                            return RegWalker.RegEntryAction.ForceMigrate;

                        case MigrationAppProfileTransRuleAction.Copy:
                            return RegWalker.RegEntryAction.Copy;

                        case MigrationAppProfileTransRuleAction.Ignore:
                            return RegWalker.RegEntryAction.Ignore;

                        // Zip entries are only meaningful when one side is a file (Machine type).
                        // A registry-to-registry migration ignores them.
                        case MigrationAppProfileTransRuleAction.ZipMigrate:
                            if (srcProductInfo.m_migrationType == ProductInfo.MigrationType.Machine || migProfileMigrator.DestProdInfo.m_migrationType == ProductInfo.MigrationType.Machine)
                                return RegWalker.RegEntryAction.ZipMigrate;
                            else
                                return RegWalker.RegEntryAction.Ignore;
                    }
                }
            }
            // constant path validation - we ignore it if the path matches the current directory as defined by
            // the new product. 
            if (oRegEntry.eType == RegEntry.Type.Value)
            {
                // Non-string values are copied, and keys (non-values) fall through to Migrate so
                // their children get examined. A string that Encode leaves unchanged has no known
                // source folder in it, so it is a constant path. Such a path is ignored when it
                // equals the destination default (say both are "D:\Support") and copied otherwise.
                // A string that Encode does change is ignored.
                if (oRegEntry.CurrentValType == RegEntry.ValType.String)
                {
                    // ignore if this value is a constant path, and equal to the default value for the new product
                    string sRegPath = oRegEntry.StringVal;
                    string sRegVariant = migProfileMigrator.m_srcProdInfo.EnvVars.Encode(sRegPath);
                    if (StringUtil.EqualsIgnoreCase(sRegPath, sRegVariant))
                    {
                        string sDefVal = null;
                        if (oRegEntry.NodeName != null && oRegEntry.NodeName.Length > 0)
                        {
                            sDefVal = (string)migProfileMigrator.GetDefaultEntry(oRegEntry, DestRootKey);
                        }

                        if (sDefVal != null && StringUtil.EqualsIgnoreCase(sDefVal, sRegPath))
                            return RegWalker.RegEntryAction.Ignore;
                        else
                            return RegWalker.RegEntryAction.Copy;
                    }
                    else
                    {
                        return RegWalker.RegEntryAction.Ignore;
                    }
                }
                else
                    return RegWalker.RegEntryAction.Copy;
            }

            // all other keys should be examined for constant paths
            return RegWalker.RegEntryAction.Migrate;
        }
    }
}
