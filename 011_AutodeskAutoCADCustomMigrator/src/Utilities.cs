using System;
using System.Collections.Specialized;
using System.Collections.Generic;
using Microsoft.Win32;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.Serialization;
using System.Security;
using System.Runtime.InteropServices;
using System.Reflection;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public class StringUtil
    {
        public static bool EqualsIgnoreCase(string s, string p)
        {
            if (p == null && s == null)
                return true;

            if (p == null || s == null)
                return false;

            if (p.Length != s.Length)
                return false;

            // Both strings have the same length here, so the start offset s.Length - p.Length is
            // always 0 and the whole of s is compared with the whole of p, ignoring case, under
            // the culture with identifier 1033.
            return System.Globalization.CompareInfo.GetCompareInfo(1033).Compare(s, s.Length - p.Length, p, 0, System.Globalization.CompareOptions.IgnoreCase) == 0;
        }
    }

    public static class StringCollectionUtil
    {
        // Copies the strings of the collection into a new array
        public static string[] ToStringArray(this StringCollection sc)
        {
            string[] result = new string[sc.Count];
            sc.CopyTo(result, 0);
            return result;
        }

        public static bool ContentEquals(this StringCollection sc, StringCollection another, bool ignoreCase)
        {
            if (object.ReferenceEquals(sc, another))
                return true;

            if (sc.Count != another.Count)
                return false;

            for (int i = 0; i < sc.Count; i++)
            {
                // The comparison is ordinal and position by position, so the same strings in
                // another order are not equal.
                if (String.Compare(sc[i], another[i],
                    ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal) != 0)
                    return false;
            }

            return true;
        }

        public static int IgnoreCaseIndex(this StringCollection sc, string searchString)
        {
            for (int i = 0; i < sc.Count; i++)
            {
                // The matching here goes through EqualsIgnoreCase, so it uses culture 1033 rather
                // than the invariant culture used by Contains below.
                if (StringUtil.EqualsIgnoreCase(searchString, sc[i]))
                    return i;
            }
            return -1;
        }

        public static bool Contains(this StringCollection sc, string searchString, bool ignoreCase)
        {
            for (int i = 0; i < sc.Count; i++)
            {
                if (String.Compare(sc[i], searchString, ignoreCase, CultureInfo.InvariantCulture) == 0)
                    return true;
            }
            return false;
        }
    }

    public static class StringDictionaryUtil
    {
        /// <summary>
        /// If the given dictionary contains the key, this method will not override it.  Use it this way if you want to keep the first added value
        /// for a given key, regardless of subsequent verifying Adds (assuming the default behavior of StringDictionary is Add() will throw if key already
        /// exists).
        /// </summary>
        public static bool SafeAdd(this StringDictionary sd, string key, string value)
        {
            // StringDictionary lower-cases its keys, so "Key" and "key" count as the same, and the
            // first value added is kept.
            if (!sd.ContainsKey(key))
            {
                sd.Add(key, value);
                return true;
            }
            return false;
        }
    }

    public class IdentityIniParser
    {
        [DllImport("kernel32.dll", EntryPoint = "GetPrivateProfileString", CharSet = CharSet.Auto)]
        private static extern int GetPrivateProfileString(string section,
                                                        string key,
                                                        string defValue,
                                                        StringBuilder value,
                                                        int size,
                                                        string filePath);

        public static string IdentityFileName = "identity.ini";

        public static string getIdentityIniPath()
        {
            return IdentityFileName;
        }

        /// <summary>
        /// This function will read the IdentityIniPath and try to return the root key to the caller.
        /// </summary>
        /// <returns>This function may throw INIException when file or format is invalid.</returns>
        public static string GetVerifiedRootKey()
        {
            string sPath = getIdentityIniPath();
            // The lookup order is the working directory first, then the product UI language
            // folder, then that language folder under the folder of this assembly. The first
            // existing file wins.
            if (!File.Exists(sPath))
            {
                sPath = Path.Combine( MigUtil.GetProductLanguageFolder(), sPath );

                if( !File.Exists(sPath))
                {
                    // If we cannot find the file in UI language folder, we still can find it in the module folder.
                    sPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), sPath);

                    if (!File.Exists(sPath))
                        throw new INIException(IniProblemType.FileNotExist);
                }
            }

            return GetVerifiedRootKey(sPath);
        }

        public static string GetVerifiedRootKey(string IdentityIniPath)
        {
            string sDefault = string.Empty;
            StringBuilder str = new StringBuilder(512);

            // The call returns the number of characters copied, and 0 when the section or key is
            // missing because the default is empty. The buffer holds at most 511 characters plus
            // the terminator.
            if (GetPrivateProfileString("ProductIdentity", "ProductRegistryRootKey", sDefault, str, 512, IdentityIniPath) <= 0)
                throw new INIException(IniProblemType.InvalidFileFormat); // could not find entry

            string sRootKey = str.ToString();
            // The split is capped at 5 pieces, so this demands at least four backslashes. A root
            // key such as "Software\Vendor\Product\R18.0\ACAD-8001:409" passes; one with fewer
            // segments is rejected as an invalid format.
            if (sRootKey.Split(new char[] { '\\' }, 5).Length != 5)
                throw new INIException(IniProblemType.InvalidFileFormat);

            return sRootKey.ToString();
        }


        public enum IniProblemType
        {
            FileNotExist = 1,
            InvalidFileFormat = 2,
            InvalidResourceKey = 3
        }
       

        [Serializable]
        public class INIException : Exception
        {
            public IniProblemType Problem { private set; get; }

            public INIException(IniProblemType prob)
                : base()
            {
                Problem = prob;
            }

            public override void GetObjectData(SerializationInfo info, StreamingContext context)
            {
                base.GetObjectData(info, context);
            }
        }

    }


    public class ProductSpecificFilePaths
    {
        Dictionary<string, string> m_productSpecificFilePathDict = null;

        bool initialized;

        static readonly ProductSpecificFilePaths instance = new ProductSpecificFilePaths();
        private ProductSpecificFilePaths()
        {
            m_productSpecificFilePathDict = null;
            initialized = false;
        }

        public static ProductSpecificFilePaths Instance
        {
            get
            {
                return instance;
            }
        }

        public string GetProductSpecificFilePath(String filename)
        {
            if (!initialized)
            {
                // The flag is set before loading, so a failed or throwing load is never retried.
                // Later lookups then see whatever the dictionary held at that point.
                initialized = true;
                initialize();
            }
            // Keys are stored lower-cased with the invariant culture, so lookups ignore case.
            // Unknown names and an absent registry key both give String.Empty, never null.
            filename = filename.ToLowerInvariant();

            if ((m_productSpecificFilePathDict == null) || (!m_productSpecificFilePathDict.ContainsKey(filename)))
            {
                return String.Empty;
            }

            return m_productSpecificFilePathDict[filename];
        }

        private void initialize()
        {
            m_productSpecificFilePathDict = new Dictionary<string, string>();
            // Path.Combine is used to append the registry sub-key name with a backslash.
            String ProductSpecificfullKeyName = Path.Combine(MigUtil.GetVerifiedRootKeyFromIni(), @"ProductSpecific");

            RegistryKey rKey = Registry.LocalMachine.OpenSubKey(ProductSpecificfullKeyName);
            if (rKey != null)
            {
                foreach (String value in rKey.GetValueNames())
                {
                    // Registry value names are unique without regard to case, so lower-casing them
                    // cannot produce duplicate keys for Add.
                    m_productSpecificFilePathDict.Add(value.ToLowerInvariant(), MigUtil.GetSafeRegString(rKey, value));
                }
                rKey.Close();
            }
        }

    }

    //! This class is to be responsible for all file IO to avoid redundant code
    public class MigUtil
    {
        #region Public methods
        /// <summary>
        /// This is here so that the compiler does not give us 
        /// warnings on these throw away function parameters
        /// </summary>
        public static bool Verify(bool expression)
        {
            // The expression is returned unchanged, so a call can sit inside an if and still
            // assert in debug builds.
            Debug.Assert(expression, "Unexpected check result:" + expression);
            return expression;
        }

        /// <summary>
        /// Same as above, but we have extra message parameter
        /// Useful for when a test fails and we need some other
        /// logic to fallback to. Waiting to see if this is useful.
        /// If not, we just call above Verify() instead
        /// </summary>
        public static bool Verify(bool expression, string message)
        {
            Debug.Assert(expression, "Unexpected check result:" + expression + ", message:" + message);
            return expression;
        }

        //! This function returns the executing file version
        //! This is not the File version of MileTor, rather, it is the executing asm: Acad.exe or the host's file version.
        static public string GetExecutingAssemblyFileVersion()
        {
            try
            {
                FileVersionInfo aFileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly().Location);

                return String.Format("{0}.{1}.{2}.{3}",aFileVersionInfo.FileMajorPart, aFileVersionInfo.FileMinorPart, aFileVersionInfo.FileBuildPart, aFileVersionInfo.FilePrivatePart);
            }
            catch (Exception)
            {
                // Any failure reading the entry assembly's version yields "0" rather than an
                // exception.
                return "0";
            }
        }

        //! This function deletes a file.
        static public bool DeleteFile(string fileFullPath, bool bThrowOnFailed)
        {
            // Delete the file if it already exists, and do nothing if it doesn't
            // because we are trying to delete it anyway
            try
            {
                if (File.Exists(fileFullPath) == true)
                {
                    File.Delete(fileFullPath);
                }

            }
            catch
            {
                // Only one of these holds per call: the exception is rethrown or the method
                // returns false. A missing file counts as success.
                if (bThrowOnFailed)
                    throw;
                else
                    return false;
            }
            return true;
        }

        static public bool DeleteDirectory(string direcotry, bool deleteReadOnly, bool throwOnFailed)
        {
            try
            {
                if (Directory.Exists(direcotry))
                {
                    if (deleteReadOnly)
                    {
                        // Directory.Delete fails on read-only files, so their attribute is cleared
                        // first throughout the tree.
                        string[] files = Directory.GetFiles(direcotry, "*.*", SearchOption.AllDirectories);

                        foreach (string file in files)
                        {
                            FileInfo fInfo = new FileInfo(file);
                            if (fInfo.IsReadOnly)
                                fInfo.IsReadOnly = false;
                        }
                    }
                    Directory.Delete(direcotry, true);
                }
            }
            catch
            {

                if (throwOnFailed)
                    throw;
                else
                    return false;
            }

            return true;
        }

        static public bool IsNetworkPath(string path)
        {
            string pathRoot = Path.GetPathRoot(path);
            // Only a drive root such as "C:\" has length 3. UNC roots, relative paths (root "")
            // and null roots all count as network paths, so a relative search path is skipped
            // unless networked files are included.
            if (pathRoot == null || pathRoot.Length != 3)
            {
                return true;
            }
            DriveInfo info = new DriveInfo(pathRoot);
            if (info.DriveType == DriveType.Network)
                return true;
            return false;
        }

        /// <summary>
        /// Convinient method to retrieve a registry value as a string.
        /// Move the logic to one place.
        /// Note, if you modify something below, you may want to check tests fail to see
        /// if they are affected.
        /// </summary>
        static public string GetSafeRegString(RegistryKey regKey, string sRegVal)
        {
            object result = null;
            string output = null;

            if (regKey == null)
                return output;

            result = regKey.GetValue(sRegVal);

            if (result != null)
            {
                output = result.ToString();
            }

            return output;
        }

        static public string StripWOWFromCURegKey(string RootRegKey)
        {
            string noWowRegKey = RootRegKey;
            int wowLocation = noWowRegKey.IndexOf("Wow6432Node", StringComparison.Ordinal);
            if (wowLocation != -1)
            {
                // The count of 12 removes the 11 characters of "Wow6432Node" plus the backslash
                // after it, so "Software\Wow6432Node\Vendor" becomes "Software\Vendor". The
                // per-user hive is read without that segment.
                noWowRegKey = noWowRegKey.Remove(wowLocation, 12);
            }

            return noWowRegKey;
        }

        static public bool GetProductInfoFromRegistryString(string productReg, ProductInfo prodInfo)
        {
            try
            {
                // This function gets the product, version, product id, and product
                // tag from a registry sub-key that is input to the function
                //
                // getting more than 5 tokens is OK because it would mean that we are on an OS with WOW64 enabled.
                string[] keyArray = productReg.Split(new char[] { '\\' }, 6);

                bool wow6432Node = false;
                // Wow has slightly different indices, act accordingly
                if (String.Compare(keyArray[1], "Wow6432Node", true, CultureInfo.InvariantCulture) == 0)
                {
                    wow6432Node = true;
                }

                prodInfo.m_product = wow6432Node ? keyArray[3] : keyArray[2];
                prodInfo.m_version = wow6432Node ? keyArray[4] : keyArray[3];
                
                string version = wow6432Node ? keyArray[4] : keyArray[3];
                // The first character of the version part is dropped before parsing, so "R18.0"
                // gives 18.0. A part that is not a number then throws FormatException, and the
                // method returns false.
                prodInfo.m_dVersion = Convert.ToDouble(version.Remove(0, 1), CultureInfo.InvariantCulture);

                // Product type details are filled only when the key reaches the product type part.
                // A shorter key still returns true, with only product and version set.
                if (((!wow6432Node) && (keyArray.GetLength(0) == 5)) || (wow6432Node && (keyArray.GetLength(0) == 6)))
                {
                    string productType = wow6432Node ? keyArray[5] : keyArray[4];
                    //
                    // Watch out for version products, they go: x:x-yyy, i.e. 3:201-ENU or 9:ENU (i.e. no hyphen!).
                    //

                    int hypenLocation = productType.IndexOf('-');
                    int colonLocation = productType.IndexOf(':');

                    // The product type must have a hyphen before a colon, as in "ACAD-8001:409".
                    // The id comes before the hyphen, the tag sits between hyphen and colon, and
                    // the language comes after the colon. A form like "9:ENU" is rejected here.
                    if ((hypenLocation == -1) || (colonLocation == -1) || (hypenLocation > colonLocation))
                    {
                        return false;
                    }

                    // The id is upper-cased with the current culture, not the invariant one.
                    prodInfo.m_productId = productType.Substring(0, hypenLocation).ToUpper();
                    string prodTag = productType.Substring(hypenLocation + 1, colonLocation - (hypenLocation + 1));

                    // Tags shorter than 4 characters keep only their last character, padded with
                    // "0" ("1" gives "01"). Longer tags keep their last two ("8001" gives "01").
                    // An empty tag makes the index -1, which throws IndexOutOfRangeException and
                    // is caught as a false return.
                    if (prodTag.Length < 4)
                    {
                        prodInfo.m_productTag = "0" + prodTag[prodTag.Length - 1];
                    }
                    else
                    {
                        prodInfo.m_productTag = prodTag.Substring(prodTag.Length - 2);
                    }

                    // The product name defaults to "" when the machine key or its value is
                    // missing.
                    prodInfo.m_productName = GetProductName(productReg);

                    prodInfo.m_languagefolder = GetProductLanguageFolder();

                    prodInfo.m_languageTag = productType.Substring(colonLocation + 1);

                    prodInfo.m_regRootKey = productReg;

                    prodInfo.m_installDir = GetAppInstallDir(productReg);
                }
            }
            catch (ArgumentException)
            {
                return false;
            }
            catch (IndexOutOfRangeException)
            {
                return false;
            }
            catch (InvalidCastException)
            {
                return false;
            }
            catch (FormatException)
            {
                return false;
            }

            return true;


        }

        static public string GetProductName(string RootRegKey)
        {
            RegistryKey rKey = Registry.LocalMachine.OpenSubKey(RootRegKey);
            string productName = null;
            if (rKey != null)
            {
                productName = MigUtil.GetSafeRegString(rKey, "ProductName");
                rKey.Close();
            }
            // Default to empty string if not available
            if (productName == null)
                productName = "";


            return productName;
        }

        /// <summary>
        /// This method gets the Root Path from registry which is the parent folder
        /// of the executable files
        /// </summary>
        /// <remarks>This folder has a concept that it is always the same as RootRegKey,
        /// but the root key could be partial (i.e. not entir path) so we save it off in the registry
        /// when available instead.
        /// </remarks>
        /// <param name="RootRegKey"></param>
        /// <returns></returns>
        static public string GetAppInstallDir( string RootRegKey )
        {
            RegistryKey rKey = Registry.LocalMachine.OpenSubKey( RootRegKey );
            if ( rKey == null )
                return null;

            object setting = rKey.GetValue( "ACADLocation" );
            if ( setting == null )
                setting = rKey.GetValue( "Location" );

            rKey.Close();

            if ( setting == null )
                return null;

            string result = setting.ToString();

            // Every folder getter here ends its result with a backslash so callers can append
            // names directly.
            if ( !result.EndsWith( "\\", StringComparison.Ordinal ) )
                result += "\\";

            return result;
        }


        static public string GetUserDataCacheFolder(string rootRegKey)
        {
            return Path.Combine(GetAppInstallDir(rootRegKey), "UserDataCache");
        }

        /// <summary>
        /// This method gets the Roamable Root Path from per user registry
        /// </summary>
        /// <remarks>This folder has a concept that RoamableRootFolder is always
        /// located on the current user, but it is stored under hklm and not HKCU.
        /// Not here.
        /// </remarks>
        /// <param name="RootRegKey"></param>
        /// <returns></returns>
        static public string GetRoamableRootFolder(string RootRegKey)
        {
            RegistryKey rKey = Registry.CurrentUser.OpenSubKey(StripWOWFromCURegKey(RootRegKey));
            if (rKey == null)
                return null;
            object setting = rKey.GetValue("RoamableRootFolder");
            rKey.Close();

            // When the user key exists but has no RoamableRootFolder, the install directory from
            // the machine key is returned instead.
            if ( setting == null )
                return GetAppInstallDir( RootRegKey );

            string result = setting.ToString();

            if (!result.EndsWith("\\", StringComparison.Ordinal))
                result += "\\";

            return result;
        }
        /// <summary>
        /// This method only works on windows vista and later.
        /// Win2000/win2003/xp does not have concept of public docs/all user docs(or
        /// C:\\Documents and Settings\\All Users\\Application Data).
        /// It always has the pattern:
        /// 
        /// RoamableRootFolder = C:\Users\[somewhere path]\AppData\Roaming\Autodesk\AutoCAD 2010\R18.0\enu\ 
        /// AllUsersFolder = C:\ProgramData\[somewhere path]\AppData\Roaming\Autodesk\AutoCAD 2010\R18.0\enu\
        /// </summary>
        /// <param name="RootRegKey"></param>
        /// <returns></returns>
        static public string GetAllUsersFolder(string RootRegKey)
        {
            RegistryKey rKey = null;

            if ((rKey = Registry.CurrentUser.OpenSubKey(StripWOWFromCURegKey(RootRegKey))) == null)
            {
                return null;
            }

            // The registry value is preferred. The path is derived from the roamable root only
            // when this value is absent.
            var AllUsersFolder = rKey.GetValue("AllUsersFolder");
            rKey.Close();

            if (AllUsersFolder != null)
            {
                string allUsersFolder = AllUsersFolder.ToString();

                if (!allUsersFolder.EndsWith("\\", StringComparison.Ordinal))
                    allUsersFolder += "\\";

                return allUsersFolder;
            }

            // If we cannot get the ALLUSER folder directly from registry,
            // then we have to try another approach
            // This is the case we are testing on vista(On this approach, if CommonAppDataFolter is like:
            // C:\ProgramData\Autodesk --> then we cannot get CommonApplicationDataFolder)
            return GetAllUsersFolderByRoamableRoot(RootRegKey);
        }

        private static string GetAllUsersFolderByRoamableRoot(string RootRegKey)
        {
            String CommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            String RoamableRootFolder = GetRoamableRootFolder(RootRegKey);

            String AppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

            try
            {
                // Normalising the path lets the ordinal search match even when the registry value
                // holds "..\" or mixed separators. A path that cannot be normalised is searched as
                // it stands.
                RoamableRootFolder = Path.GetFullPath(RoamableRootFolder);
            }
            catch (System.Exception)
            {
            }
            int roamableIndex = RoamableRootFolder.IndexOf(AppDataFolder, StringComparison.Ordinal);

            // When the roamable root is not under the user's AppData, or has nothing after it, the
            // roamable root itself is returned as the all-users folder.
            if (roamableIndex == -1 || RoamableRootFolder.Length <= (AppDataFolder.Length + 1))
            {
                string info = "Failed to get AllUserFolder.\n"
                            + "CommandAppDataFolder = " + CommonAppDataFolder + "\n"
                            + "RoamableRootFolder = " + RoamableRootFolder + "\n"
                            + "AppDataFolder = " + AppDataFolder + "\n";

                return GetRoamableRootFolder(RootRegKey);
            }

            string remainPath = RoamableRootFolder.Substring(roamableIndex + AppDataFolder.Length + 1);

            return Path.Combine(CommonAppDataFolder, remainPath);
        }
        /// <summary>
        /// This method gets the Root Path from registry which is the parent folder
        /// of some non-roamable user documents (either in appdata/local or tmp
        /// folder
        /// </summary>
        /// <remarks>This folder has a concept that LocalRootFolder is always
        /// located on the current user, but it is stored under hklm and not HKCU.
        /// Not here.
        /// </remarks>
        /// <param name="RootRegKey"></param>
        /// <returns></returns>
        static public string GetLocalRootFolder(string RootRegKey)
        {
            RegistryKey rKey = Registry.CurrentUser.OpenSubKey(StripWOWFromCURegKey(RootRegKey));
            if (rKey == null)
                return null;

            object setting = rKey.GetValue("LocalRootFolder");

            rKey.Close();

            if (setting == null)
                return null;

            string result = setting.ToString();

            if (!result.EndsWith("\\", StringComparison.Ordinal))
                result += "\\";

            return result;
        }

        static public string GetTempFolder()
        {
            return Path.GetTempPath();
        }

        static public string GetVerifiedRootKeyFromIni()
        {
            return IdentityIniParser.GetVerifiedRootKey();
        }
        #endregion

        static public string GetProductLanguageFolder()
        {
            return Marshal.PtrToStringAuto( NativeMethods.acudGetProductUILanguage() );
        }

        static public string GetProductLanguageFolder(string RootRegKey)
        {
            string languageRootKey = RootRegKey + @"\InstalledUILanguages";

            RegistryKey rKey = Registry.LocalMachine.OpenSubKey(languageRootKey);
            if (rKey == null)
                return null;
            // This reads the key's default (unnamed) value and falls back to "en-US" when it is
            // absent.
            return (string)rKey.GetValue("", "en-US");
        }
    }
}
