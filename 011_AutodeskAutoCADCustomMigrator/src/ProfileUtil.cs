using System.IO;

using System.CodeDom.Compiler;

using Microsoft.Win32;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Helpers that find a user profile's registry entries and its storage (.aws) file, and build
    /// paths that are safe to use as file names.
    /// </summary>
    public class ProfileUtil
    {
        public const string ProfilesDirectory = "Profiles";
        public const string ProfilesRegistryTree = "Profiles";
        public const string ProfilesStorageRegistryKey = "ProfileStorage";
        public const string FixedProfileStorageFile = "FixedProfile.aws";
        public const string ProfileStorageFileName = "Profile.aws";
        public const string ProfileStorageFileExtension = ".aws";

        /// <summary>
        /// Returns null, not an empty array, when the profiles key is absent under the current
        /// user, so callers must check for null before enumerating.
        /// </summary>
        public static string[] GetProfiles(string RootRegKey)
        {
            // The root key has its WOW part stripped before it is opened under the current user
            // hive.
            using (RegistryKey CUKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(RootRegKey) + "\\" + ProfilesRegistryTree))
            {
                if (null == CUKey)
                {
                    return null;
                }

                // Find all the CUSTOM profiles
                return CUKey.GetSubKeyNames();
            }
        }

        /// <summary>
        /// Remove all invalid chars for file name from input profile name.
        /// http://msdn2.microsoft.com/en-us/library/aa365247.aspx#naming_conventions
        /// </summary>
        public static string StripInvalidCharsFromProfileName(string profileName)
        {
            // These are the nine characters that Windows forbids in file names. Control characters
            // and reserved device names are not removed, so "a:b*" becomes "ab".
            string invalidChars= "\\/:*?\"<>|";
            foreach (char c in invalidChars)
            {
                // Removed characters are dropped outright rather than replaced, so two names that
                // differ only in these characters map to the same folder.
                profileName = profileName.Replace(c.ToString(), string.Empty);
            }

            return profileName;
        }

        /// <summary>
        /// Searches for profile storage file.
        /// </summary>
        public static string GetProfileStorageFile(string regRootKey, string profileName)
        {
            // Check if the custom file exists
            string profileStorageFile = ProfileUtil.GetProfileStorageFileFromRegistry(regRootKey, profileName);

            // In case it doesn't exist, use the default file
            if (string.IsNullOrEmpty(profileStorageFile))
            {
                // An empty registry value is treated the same as a missing one.
                profileStorageFile = GetDefaultProfileStorageFile(regRootKey, profileName);
            }

            return profileStorageFile;
        }

        /// <summary>
        /// Create profile storage full path from profile name
        /// </summary>
        public static string ProfileNameToStorageFullName(string profileName)
        {
            // Returns a relative path such as "My:Profile" -> "MyProfile\Profile.aws". The caller
            // must combine it with a root folder.
            return Path.Combine(StripInvalidCharsFromProfileName(profileName), ProfileStorageFileName);
        }

        /// <summary>
        /// Construct and return the default profile storage file in the roamable user data folder.
        /// </summary>
        public static string GetDefaultProfileStorageFile(string regRootKey, string profileName)
        {
            string roamFolder = MigUtil.GetRoamableRootFolder(regRootKey);          // Current User - Application Data Folder
            return Path.Combine(Path.Combine(roamFolder, @"Support\Profiles"), ProfileNameToStorageFullName(profileName));
        }

        /// <summary>
        /// Returns the custom profile storage file saved in registry. If 
        /// it does not exist then returns null.
        /// </summary>
        public static string GetProfileStorageFileFromRegistry(string regRootKey, string profileName)
        {
            // Passing false is assumed to open the key read-only. A missing key yields null, not
            // an exception.
            using (RegistryKey rkey = Migrator.GetProfileGeneralRegKey(regRootKey, profileName, false))
            {
                if (null != rkey)
                {
                    // Check if the storage value is present
                    object value = rkey.GetValue(ProfilesStorageRegistryKey, null /* No Default Value */);
                    if (null != value)
                    {
                        // Any non-null value kind is turned into a string with ToString.
                        return value.ToString();
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Saves the custom reg key which points to the location of the custom profile storage. 
        /// </summary>
        public static void SetProfileStorageFileToRegistry(string regRootKey, string profileName, string storageFileFullName)
        {
            // Passing true is assumed to open the key for writing. If no key comes back, the value
            // is silently not saved.
            using (RegistryKey rkey = Migrator.GetProfileGeneralRegKey(regRootKey, profileName, true))
            {
                if (null != rkey)
                {
                    rkey.SetValue(ProfilesStorageRegistryKey, storageFileFullName);
                }
            }
        }

        /// <summary>
        /// Constructs the default shipped profile storage file name and returns it.
        /// If the user data cache folder is unknown an empty string is returned.
        /// </summary>
        /// <param name="regRootKey"></param>
        /// <returns></returns>
        public static string GetShippedProfileStorageFile(string regRootKey)
        {
            // With no cache folder the method returns string.Empty rather than null, so callers
            // should test with IsNullOrEmpty.
            string machineAppDataRoot = MigUtil.GetUserDataCacheFolder(regRootKey);
            if (string.IsNullOrEmpty(machineAppDataRoot) == false)
            {
                AdMigratorResources adLocalResources = new AdMigratorResources();
                // The default profile name comes from localized resources, so the resulting path
                // depends on the UI language.
                string defaultProfileName = adLocalResources.GetString("UNNAMED_PROFILE");
                return Path.Combine(Path.Combine(machineAppDataRoot, @"Support\Profiles"), ProfileNameToStorageFullName(defaultProfileName));
            }

            return string.Empty;
        }
    }
}
