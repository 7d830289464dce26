/*
 * Reads AutoCAD product and profile settings from the Windows registry to find earlier installed
 * releases and the per-user data a migration copies. GetInstalledAppList parses the destination
 * product's registry key into m_destProdInfo, then populateArrayList scans the native and
 * Wow6432Node machine keys for older versions whose product id, tag and language match it.
 * populateArrayList and SetHasMigrated read m_destProdInfo, so GetInstalledAppList must run first
 * on the same instance. The static helpers open current-user keys through
 * MigUtil.StripWOWFromCURegKey, read or write the current profile's workspace and the AutoMigrate
 * flag, and gather semicolon-separated search paths from every profile to locate support files.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Customization;
using Microsoft.Win32;

namespace Autodesk.AutoCAD.CustomMigrator
{        
    #region  ---------------- Migrator ----------------------

    public partial class Migrator
    {
        public static bool m_bErrors = false;
        /// <summary>
        /// Assigned only by GetInstalledAppList, which replaces it with a fresh ProductInfo on each
        /// call; it stays null until then.
        /// </summary>
        private ProductInfo m_destProdInfo = null;

        /// <summary>
        /// SetHasMigrated reads m_version from this when it records the migration path, so it must
        /// be set before SetHasMigrated is called with 0.
        /// </summary>
        public ProductInfo SourceProdInfo { 
            get; 
            set;
        }

        /// <summary>
        /// Returns the destination parsed by the latest GetInstalledAppList call, or null if that
        /// method has not run.
        /// </summary>
        public ProductInfo destProductInfo()
        {
            return m_destProdInfo;
        }

        // REQ1: All products earlier than 14 are not supported: Release 14 R14 
        // REQ2: All CUIX files compatible from R16 only. Acad 2004

        public double MinProductVersion = 14.1;
        /// <summary>
        /// These thresholds are instance fields, and populateArrayList overwrites them with 6 and
        /// 10 for an LT destination, so the lowered values remain for every later call on the same
        /// Migrator.
        /// </summary>
        public double MinCUIVersion = 16.2;

        // Added to support products after LT2006 which always populate CustomizationSection current versions even if data fails
        public static int ProductReleaseMajorVersion
        {
            get
            {
                int currMajorReleaseVersion = CustomizationSection.CurrMajorVer;
                // A value of -1 means the static version data is not populated yet; a
                // CustomizationSection is built only for that side effect, and the second read is
                // returned even if it is still -1.
                if (-1 == currMajorReleaseVersion)
                {
                    // Retry CustomizationSection initialization.
                    new CustomizationSection();
                    currMajorReleaseVersion = CustomizationSection.CurrMajorVer;
                }

                return currMajorReleaseVersion;
            }
        }

        // Added to support products after LT2006 which always populate CustomizationSection current versions even if data fails
        public static int ProductReleaseMinorVersion
        {
            get
            {
                int currMinorReleaseVersion = CustomizationSection.CurrMinorVer;
                // Same retry as the major version: construct a CustomizationSection once, then
                // return whatever the static now holds, possibly still -1.
                if ( -1 == currMinorReleaseVersion)
                {
                    // Retry CustomizationSection initialization.
                    new CustomizationSection();
                    currMinorReleaseVersion = CustomizationSection.CurrMinorVer;
                }

                return currMinorReleaseVersion;
            }
        }

        /// <summary>
        /// Returns null when the destination key cannot be parsed; otherwise returns a list of
        /// ProductInfo for older matching releases, which may be empty.
        /// </summary>
        public ArrayList GetInstalledAppList( string DestRootKeyName )
        {
            string strDestRootKeyName = DestRootKeyName;
            m_destProdInfo = new ProductInfo();

            // Fills m_destProdInfo before anything else, because populateArrayList compares every
            // candidate against it.
            if (!MigUtil.GetProductInfoFromRegistryString(strDestRootKeyName, m_destProdInfo))
            {
                return null;
            }

            // Prepare ArrayList

            ArrayList appList = new ArrayList();
            // The split keeps at most five parts, and only the first two are reused; the key
            // therefore needs at least one backslash or tokens[1] is out of range.
            string[] tokens = strDestRootKeyName.Split(new[] { '\\' }, 5);
            // Example: for "A\\B\\C\\D" the scan root is "A\\B\\" followed by the parsed product
            // name.
            string srcRootKey = tokens[0] + "\\" + tokens[1] + "\\" + m_destProdInfo.m_product;

            populateArrayList( appList, srcRootKey);

            // The same root with Wow6432Node inserted after the first part covers 32-bit
            // registrations; results from both scans go into the same list.
            srcRootKey = tokens[0] + "\\Wow6432Node\\" + tokens[1] + "\\" + m_destProdInfo.m_product;
            populateArrayList(appList, srcRootKey);
            
            return appList;
        }

        /// <summary>
        /// Adds to installedApps each older release of the destination product that has both
        /// machine and current-user keys and a product subkey whose id, tag and language match.
        /// Example: with a destination version of 24.1 and a non-LT product, a version key parsed
        /// as 23.0 is scanned, while 13.0 and 24.1 are skipped.
        /// </summary>
        public void populateArrayList(ArrayList installedApps, string srcRootKey)
        {
            // A missing root, such as an absent Wow6432Node branch, simply adds nothing.
            RegistryKey sourceRoot = Registry.LocalMachine.OpenSubKey(srcRootKey);

            if (null == sourceRoot)
                return;

            // if we are in LT then minimum version of product is version 6 and
            // Earliest supported CUI version is 10

            if (m_destProdInfo.isLT)
            {
                // The lowered limits are written into the instance fields, not into locals.
                MinProductVersion = 6;
                MinCUIVersion = 10;
            }
            string[] verNames = sourceRoot.GetSubKeyNames();

            foreach (string verName in verNames)
            {
                ProductInfo sourceProdInfo = new ProductInfo();
                // Find source program's version folder excluding
                //      xxxx - Status, <productid>
                if (MigUtil.GetProductInfoFromRegistryString(srcRootKey + "\\" + verName, sourceProdInfo))
                {
                    // The strict upper bound excludes the destination's own version and any newer
                    // one.
                    if (sourceProdInfo.m_dVersion >= MinProductVersion && sourceProdInfo.m_dVersion < m_destProdInfo.m_dVersion)
                    {
                        //Find all installed apps based on above subkeys
                        RegistryKey migRootProf = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(srcRootKey) + "\\" + verName);
                        // Versions with no per-user settings are skipped; the key is only tested
                        // for existence and is closed at once.
                        if (migRootProf != null)
                        {
                            migRootProf.Close();
                            RegistryKey migRootRoot = Registry.LocalMachine.OpenSubKey(srcRootKey + "\\" + verName);
                            if (migRootRoot != null)
                            {
                                //Iterate through all sub keys of those above keys
                                string[] sourceVerSubKeys = migRootRoot.GetSubKeyNames();

                                foreach (string sourceVerSubKey in sourceVerSubKeys)
                                {
                                    ProductInfo checkProdInfo = new ProductInfo();

                                    // Find source <productid>-<langid> portion:  <productid>
                                    int i;
                                    // Only subkeys with a dash are considered, and the first colon
                                    // must not come before that dash.
                                    if ((i = sourceVerSubKey.IndexOf('-')) >= 0)
                                    {
                                        // Find source <productid>-<langid> portion:  <langid>
                                        int j;
                                        if ((j = sourceVerSubKey.IndexOf(':')) >= i && MigUtil.GetProductInfoFromRegistryString(srcRootKey + "\\" + verName + "\\" + sourceVerSubKey, checkProdInfo))
                                        {
                                            string sourceRegProdStr;
                                            bool checkLang = false;
                                            // For this language tag the product tag is compared
                                            // with itself and the language check is forced true,
                                            // so only the product id decides the match.
                                            if (m_destProdInfo.m_languageTag == "24242424") //special case for CAD and LT (WHT X-KEY)
                                            {
                                                sourceRegProdStr = m_destProdInfo.m_productTag;
                                                checkLang = true;
                                            }
                                            else
                                            {
                                                sourceRegProdStr = checkProdInfo.m_productTag;
                                                // Otherwise both the product tag and the language
                                                // tag must equal the destination's, using a
                                                // case-sensitive comparison.
                                                checkLang = checkProdInfo.m_languageTag.Equals(m_destProdInfo.m_languageTag);
                                            }
                                            //Compare that productId & lang tag match with current product
                                            if (m_destProdInfo.idEquals(checkProdInfo.m_productId) && sourceRegProdStr.Equals(m_destProdInfo.m_productTag) && checkLang)
                                            {
                                                //Get display name and additional info
                                                RegistryKey migRootRootSub = Registry.LocalMachine.OpenSubKey(checkProdInfo.m_regRootKey);
                                                if (migRootRootSub != null)
                                                {
                                                    // The Language value is preferred and LangAbbrev is
                                                    // the fallback; both may be missing, which leaves
                                                    // language null.
                                                    string language = MigUtil.GetSafeRegString(migRootRootSub, "Language");
                                                    if (language == null)
                                                    {
                                                        language = MigUtil.GetSafeRegString(migRootRootSub, "LangAbbrev");
                                                    }

                                                    migRootRootSub.Close();

                                                    // Entries without a non-blank product name are never
                                                    // added.
                                                    if (checkProdInfo.m_productName != null && checkProdInfo.m_productName.Trim().Length > 0)
                                                    {
                                                        // Example: the name "Foo" with the language
                                                        // "English" becomes "Foo - English", while a name
                                                        // already ending in "english", in any case, is left
                                                        // without a suffix.
                                                        if (language != null && !checkProdInfo.m_productName.EndsWith(language, StringComparison.OrdinalIgnoreCase))
                                                        {
                                                            checkProdInfo.m_displayName = checkProdInfo.m_productName + " - " + language;
                                                        }
                                                        // This covers both a null language and a name that
                                                        // already carries it.
                                                        if (string.IsNullOrEmpty(checkProdInfo.m_displayName))
                                                        {
                                                            checkProdInfo.m_displayName = checkProdInfo.m_productName;
                                                        }
                                                        installedApps.Add(checkProdInfo);
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                migRootRoot.Close();
                            }
                        }

                    }
                }

            }
            sourceRoot.Close();
        }

        /// <summary>
        /// Reads the unnamed default value of the current-user Profiles key, which holds the
        /// default profile name; returns an empty string if the key is missing.
        /// </summary>
        public static string GetDefaultProfile( string RootRegKey )
        {
            RegistryKey CU_ACADRegKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(RootRegKey) + "\\Profiles");
            if (CU_ACADRegKey == null)
            {
                return string.Empty;
            }
            string profile = CU_ACADRegKey.GetValue("", string.Empty).ToString();
            CU_ACADRegKey.Close();

            return profile;
        }

        // Profile name is its localized name or null if it is the fixed single profile
        public static RegistryKey GetProfileGeneralRegKey(string RootRegKey, string ProfileName, bool bWritable)
        {
            // ProfileName is null, use FixedProfile otherwise use the current Profile

            RegistryKey profRegKey = null;

            RegistryKey rootKey = null;
            RegistryKey generalKey = null;

            try
            {
                // Opens the General key under either FixedProfile or Profiles\<name>. The caller
                // owns the returned key and must close it, as GetProfileGeneralRegKey's callers
                // here do with using.
                string strKeyPath = ((ProfileName == null) ?
                                    "FixedProfile\\General" :
                                    "Profiles\\" + ProfileName + "\\General");

                rootKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(RootRegKey), bWritable);

                // If the product key is missing, rootKey is null and this throws; the catch then
                // turns that into a null result.
                generalKey = rootKey.OpenSubKey(strKeyPath, bWritable);
                profRegKey = generalKey;
            }
            catch (Exception)
            {
                profRegKey = null;
            }
            finally
            {
                if (rootKey != null)
                {
                    rootKey.Close();
                }
            }


            return profRegKey;
        }

        /// <summary>
        /// Resolves the current profile from the default value of Profiles and returns that
        /// profile's key, open with the requested access. The caller must close the result. Any
        /// failure, such as a missing product or Profiles key, is swallowed and gives null, as does
        /// a profile name with no subkey.
        /// </summary>
        public static RegistryKey GetCurrentProfileRegKey(string RootRegKey, bool bWritable)
        {
            RegistryKey profRegKey = null;

            RegistryKey rootKey = null;
            RegistryKey profilesKey = null;

            try
            {
                rootKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(RootRegKey), bWritable);

                profilesKey = rootKey.OpenSubKey("Profiles", bWritable);
                string currentProfile = (string)profilesKey.GetValue(string.Empty, string.Empty);

                // If the current profile name is empty (I do not currently reproduce this scenario) then
                // it seems that the unnamed profile is returned
                if (string.IsNullOrEmpty(currentProfile))
                {
                    // The fallback name comes from localized resources, so it matches the unnamed
                    // profile's key name only in the installed language.
                    currentProfile = new AdMigratorResources().GetString("UNNAMED_PROFILE_FULL_NAME");
                }

                profRegKey = profilesKey.OpenSubKey(currentProfile, bWritable);
            }
            catch (Exception)
            {
            }
            finally
            {
                if (rootKey != null)
                {
                    rootKey.Close();
                }
                if (profilesKey != null)
                {
                    profilesKey.Close();
                }
            }
            return profRegKey;
        }

        //Used in Migrator to get current profile workspace
        public static string GetCurrentProfileWorkspaceName(string RootRegKey)
        {
            RegistryKey currRegKey = null;
            RegistryKey generalRegKey = null;

            try
            {
                // A null profile key makes the next line throw, which the catch turns into an
                // empty string.
                currRegKey = GetCurrentProfileRegKey(RootRegKey, false);

                generalRegKey = currRegKey.OpenSubKey("General", false);

                // A WSCURRENT value that is not a string fails the cast and also yields an empty
                // string.
                return (string) generalRegKey.GetValue("WSCURRENT", string.Empty);
            }
            catch (Exception)
            {
                return string.Empty;
            }
            finally
            {
                if (currRegKey != null)
                {
                    currRegKey.Close();
                }
                if (generalRegKey != null)
                {
                    generalRegKey.Close();
                }
            }
        }

        // Sets profile workspace name
        //This function is use by the migrator to change the name of 
        //the intial workspace to the new one set in the new CUIx
        public static bool SetProfileWorkspaceName(string RootRegKey, string profile, string strWorkspaceName)
        {
            // True means success. Both writes happen inside one try, so if the second write fails
            // the first one stays written and the result is false.
            bool bErrorStatus = true;
            RegistryKey currRegKey = null;
            RegistryKey generalRegKey = null;
            try
            {
                currRegKey = GetCurrentProfileRegKey(RootRegKey, true);
                // The name is stored both on the profile key itself and as WSCURRENT under its
                // General subkey.
                currRegKey.SetValue("WorkspaceNameAtProfileSave", strWorkspaceName);

                generalRegKey = currRegKey.OpenSubKey("General", true);
                generalRegKey.SetValue("WSCURRENT", strWorkspaceName);
            }
            catch (Exception)
            {
                bErrorStatus = false;
            }
            finally
            {
                if (currRegKey != null)
                {
                    currRegKey.Close();
                }
                if (generalRegKey != null)
                {
                    generalRegKey.Close();
                }
            }

            return bErrorStatus;
        }

        //Cecks if user has been migrated available
        public static bool HasMigrated(string RootRegKey)
        {
            // Returns true only for a DWORD AutoMigrate value other than 1 or 2. Example: 0 or 3
            // gives true, while 2, a missing value or a string "0" gives false.
            RegistryKey cadRegKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey( RootRegKey ));

            if ( cadRegKey == null)
                return false;

            object value = cadRegKey.GetValue("AutoMigrate");
            cadRegKey.Close();
            
            if ( value == null || !(value is Int32)) 
                return false;
            
            int iValue = (int)value ;
            // This indicates that the migration has been suppressed
            if (iValue == 1 || iValue == 2) 
                return false;

            return true;
        }

        //Sets user has migrated value 
        public static void SetHasMigrated( Migrator migrator, int iValue)
        {
            // Reads the destination set by GetInstalledAppList on this migrator, so calling it
            // before that method fails.
            string CUACADRootRegKey = migrator.destProductInfo().m_regRootKey;

            // Opened writable, and assumed to exist, since it is used without a null check.
            RegistryKey root = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(CUACADRootRegKey), true);

            root.SetValue("AutoMigrate", iValue);
            root.Close();

            // The code also sets a new MigrationPath key inside the CUI dir as well
            RegistryKey rootcui = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(CUACADRootRegKey) + "\\Customization", true);
            // The Customization subkey is created when it is missing, so MigrationPath can always
            // be written if the product key exists.
            if (rootcui == null)
            {
                rootcui = Registry.CurrentUser.CreateSubKey(MigUtil.StripWOWFromCURegKey(CUACADRootRegKey) + "\\Customization");
            }
            if (rootcui != null)
            {
                // Example: SetHasMigrated(m, 0) records the source version as MigrationPath, while
                // any other value, such as 2, stores an empty string.
                rootcui.SetValue("MigrationPath", (iValue == 0) ? migrator.SourceProdInfo.m_version : "");
                rootcui.Close();
            }
        }

        /// <summary>
        /// Sets the value of the AutoMigrate value to 2, indicating that migration has been suppressed.
        /// </summary>
        public static void SetMigrationSuppressed(string productRegKey)
        {
            using (RegistryKey root = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(productRegKey), true))
            {
                // The explicit Int32 stores a DWORD, which is the only type HasMigrated
                // recognizes; there it reads as suppressed.
                root.SetValue("AutoMigrate", (Int32)2);
            }
        }

        //Gets profile associated custom icon path
        public static string GetProfileCustomIconPath(string profileRegKey, string productRegRoot)
        {
            // Returns the profile's IconFilePath from its General Configuration key, or else
            // support\icons under the product's roamable root. Returns null when both inputs are
            // empty or when any step throws.
            RegistryKey profileGeneralRegKey = null;
            string iconPath = null;

            try
            {
                if (!string.IsNullOrEmpty(profileRegKey))
                {
                    profileGeneralRegKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(profileRegKey) + "\\General Configuration");
                    if (profileGeneralRegKey != null)
                    {
                        iconPath = profileGeneralRegKey.GetValue("IconFilePath", string.Empty) as string;
                    }
                }

                if ((string.IsNullOrEmpty(iconPath)) && (!string.IsNullOrEmpty(productRegRoot)))
                {
                    // The fallback depends only on productRegRoot, so every profile of one product
                    // falls back to the same folder.
                    iconPath = Path.Combine(MigUtil.GetRoamableRootFolder(productRegRoot), "support\\icons");
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (profileGeneralRegKey != null)
                {
                    profileGeneralRegKey.Close();
                }
            }
            return iconPath;
        }

        // Assumes a single product restriction that would be valid for ACAD but possibly not so for Vertical profiles
        public static IList<string> GetAllProfileCustomIconPaths(string productRegRoot)
        {
            // Builds each profile's key as <root>\Profiles\<name>. Duplicates, including the
            // shared fallback folder, are dropped case-insensitively, and the first occurrence
            // keeps its place.
            IList<string> allIconPaths = new List<string>();
            foreach (var profile in ProfileUtil.GetProfiles(productRegRoot))
            {
                string iconPath = GetProfileCustomIconPath(productRegRoot + "\\" + "Profiles" + "\\" + profile, productRegRoot);

                if (!string.IsNullOrEmpty(iconPath) && !allIconPaths.Contains(iconPath, StringComparer.OrdinalIgnoreCase))
                {
                    allIconPaths.Add(iconPath);
                }
            }
            return allIconPaths;
        }

        //Gets the profile support file search locations
        public static IList<string> GetProfileSupportFileSearchPaths(bool isACAD, string profileRegKey)
        {
            RegistryKey profileGeneralRegKey = null;
            IList<string> searchPaths = new List<string>();
            try
            {
                // AutoCAD keeps its support path in the General value ACAD, and other products
                // keep it in Support.
                string valueName = "ACAD";
                if (!isACAD)
                {
                    valueName = "Support";
                }

                profileGeneralRegKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(profileRegKey) + "\\General");

                if(profileGeneralRegKey == null)
                {
                    // A missing General key or value gives an empty list, not null; exceptions are
                    // swallowed the same way.
                    return searchPaths;
                }

                object value = profileGeneralRegKey.GetValue(valueName);
                profileGeneralRegKey.Close();

                if (value == null)
                {
                    return searchPaths;
                }

                // The split yields at most 100 pieces and drops empty entries, and duplicates are
                // removed case-insensitively in order. Example: "C:\\a;;C:\\A;C:\\b" gives
                // ["C:\\a", "C:\\b"].
                searchPaths = value.ToString().Split(new[] { ';' }, 100, StringSplitOptions.RemoveEmptyEntries)
                            .Distinct(StringComparer.OrdinalIgnoreCase).ToList();

            }
            catch(Exception)
            {
            }
            return searchPaths;
        }

        // Assumes a single product restriction that would be valid for ACAD but possibly not so for Vertical profiles
        public static IList<string> GetAllProfileSupportFileSearchPaths(bool isACAD, string productRegRoot)
        {
            // Merges the paths of every profile in profile order, keeping the first spelling of
            // each path when compared case-insensitively.
            IList<string> allSearchPaths = new List<string>();
            foreach (var profile in ProfileUtil.GetProfiles(productRegRoot))
            {
                string profileRegKey = productRegRoot + "\\" + "Profiles" + "\\" + profile;
                foreach (var path in GetProfileSupportFileSearchPaths(isACAD, profileRegKey))
                {
                    if (!allSearchPaths.Contains(path, StringComparer.OrdinalIgnoreCase)) allSearchPaths.Add(path);
                }
            }
            return allSearchPaths;
        }

        // Generic method to get a multi-valued profile key as a list
        private static IList<string> GetProfileMultiplePaths(string productRegRoot, string profileName, string keyValName)
        {
            // Reads a semicolon-separated value from the profile's General key, where a null
            // profileName selects FixedProfile. The result is split and deduplicated like the
            // support path; a missing key or value, or one that is not a string, gives an empty
            // list.
            IList<string> searchPaths = new List<string>();
            try
            {
                // The using block closes the key returned by GetProfileGeneralRegKey, which the
                // caller owns.
                using (var profileGeneralRegKey = GetProfileGeneralRegKey(productRegRoot, profileName, false))
                {
                    if (profileGeneralRegKey == null)
                    {
                        return searchPaths;
                    }

                    string value = profileGeneralRegKey.GetValue(keyValName, string.Empty) as string;
                    if (string.IsNullOrEmpty(value))
                    {
                        return searchPaths;
                    }

                    searchPaths = value.Split(new[] { ';' }, 100, StringSplitOptions.RemoveEmptyEntries)
                                .Distinct(StringComparer.OrdinalIgnoreCase).ToList();
                }
            }
            catch (Exception)
            {
            }
            return searchPaths;
        }

        //Gets the profile texture map search locations
        public static IList<string> GetProfileTextureMapSearchPaths(string productRegRoot, string profileName)
        {
            // Reads the AVEMAPS value through GetProfileMultiplePaths.
            return GetProfileMultiplePaths(productRegRoot, profileName, "AVEMAPS");
        }

        // Assumes a single product restriction that would be valid for ACAD but possibly not so for Vertical profiles
        public static IList<string> GetAllProfileTextureMapSearchPaths(string productRegRoot)
        {
            IList<string> allSearchPaths = new List<string>();

            var profilesInRootKey = ProfileUtil.GetProfiles(productRegRoot);
            // A null profile list gives an empty result, not an exception.
            if (profilesInRootKey == null)
            {
                return allSearchPaths;
            }

            foreach (var profile in profilesInRootKey)
            {
                foreach (var path in GetProfileTextureMapSearchPaths(productRegRoot, profile))
                {
                    allSearchPaths.Add(path);
                }
            }
            // Deduplicating once at the end gives the same first-occurrence order as checking on
            // each add.
            return allSearchPaths.Distinct(StringComparer.OrdinalIgnoreCase).ToList();
        }

        /// <summary>
        /// Tries FileName as given, absolute or relative to the current directory, and then under
        /// each support path of the profile; returns null if nothing is found.
        /// </summary>
        public static string FindFirstProfileSupportFile(bool isACAD, string FileName, string profileRegKey)
        {
            // First try search path as is
            if (File.Exists(FileName))
            {
                return FileName;
            }

            // If invalid search as filename with relative search paths

            IList<string> searchPaths = GetProfileSupportFileSearchPaths(isACAD, profileRegKey);
            return SearchFirstFile(FileName, searchPaths);
        }

        public static string SearchFirstFile(string FileName, IList<string> searchLocations)
        {
            // A null exclusion list means no location is skipped.
            return SearchFirstFile(FileName, searchLocations, null);
        }

        /// <summary>
        /// Returns FileName if it exists, otherwise the first location\FileName that exists, in
        /// list order, or null. Example: "a.pgp" with locations ["C:\\x", "C:\\y"] and exclusions
        /// ["c:\\X"] checks only "C:\\y\\a.pgp".
        /// </summary>
        public static string SearchFirstFile(string FileName, IList<string> searchLocations, IList<string> excludedSearchLocations)
        {
            try
            {
                if (File.Exists(FileName))
                {
                    return FileName;
                }

                foreach (string scanLocation in searchLocations)
                {
                    // Exclusions match whole location strings case-insensitively, so "C:\\x" and
                    // "C:\\x\\" count as different locations.
                    if ((excludedSearchLocations == null || !excludedSearchLocations.Contains(scanLocation, StringComparer.OrdinalIgnoreCase)))
                    {
                        string tempStr = scanLocation + "\\" + FileName;
                        if (File.Exists(tempStr))
                        {
                            return tempStr;
                        }
                    }
                }
            }
            catch (NotSupportedException)
            {
                return null;
            }
            return null;
        }

        public static string FindFirstDefaultSupportFile(bool isACAD, string FileName, string RootRegKey)
        {
            string DefProf = GetDefaultProfile(RootRegKey);
            // The profile key is built from the default profile name, which is empty when the
            // Profiles key is missing.
            string ProfileRegKey = RootRegKey + "\\" + "Profiles" + "\\" + DefProf + "\\";

            return FindFirstProfileSupportFile(isACAD, FileName, ProfileRegKey);
        }

        public static string FindDefaultSupportFileDir( bool isACAD, string FileName, string RootRegKey)
        {
            string DefProf = GetDefaultProfile(RootRegKey);
            string ProfileRegKey = RootRegKey + "\\" + "Profiles" + "\\" + DefProf + "\\";

            // Uses the same lookup as FindFirstDefaultSupportFile but returns only the folder of
            // the match.
            string fileWithPath = FindFirstProfileSupportFile(isACAD, FileName, ProfileRegKey);

            if (fileWithPath != null)
            {
                return Path.GetDirectoryName(fileWithPath);
            }

            // Otherwise return the root Support Directory of the root registry key
            return MigUtil.GetRoamableRootFolder(RootRegKey) + "Support";
        }

        #region Enum descriptions functions

        public static string GetEnumDescription(Type type, Enum value)
        {
            // Uses the enum member's name from ToString to find its field.
            return GetEnumDescription(type, value.ToString());
        }

        public static string GetEnumDescription(Type type, string name)
        {
            // Reads DescriptionAttribute from the enum field with that name. The attribute text is
            // used as a resource key, not as display text.
            DescriptionAttribute[] attributes = (DescriptionAttribute[])type.GetField(name).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length == 0)
            {
                // Example: a member Foo without the attribute returns "Foo", while
                // [Description("KEY")] returns the localized resource string for "KEY".
                return name;
            }
            return new AdMigratorResources().GetString(attributes[0].Description);
        }

        #endregion Enum descriptions functions
    }
    #endregion  ---------------- Migrator ----------------------
}
