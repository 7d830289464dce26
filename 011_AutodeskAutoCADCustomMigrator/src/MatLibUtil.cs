/*
 * Finds the favorite material library file, reads and replaces the list of user material libraries
 * kept in a profile storage file, and lists a library's dependency files. The favorite path comes
 * from a registry value under the profile's General key, with a fixed path under the roaming
 * folder as the fallback. For profile storage, the file is parsed, its material browser section is
 * located, and the MaterialBrowserState attribute text is parsed as XML. When writing, the updated
 * XML is put back into that attribute and the file is saved.
 */
using System.Xml;
using System.IO;
using System.Security;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Collections.Specialized;
using Autodesk.Autocad.MaterialLibrary.Serialization;

using Microsoft.Win32;
using Autodesk.AutoCAD.CustomMigrator;

namespace Autodesk.AutoCAD.CustomMigrator
{
    class MatLibUtil
    {
        private const string MatLibFileExtension = ".adsklib";

        private const string MyFavMatLibFileName = "FavoriteMaterials.adsklib";
        private const string MyFavMatLibFolder = "Materials";
        /// <summary>
        /// Name of the registry value that holds the favorites library path.
        /// </summary>
        private const string MyFavMatLibRegKey = "FavoriteMaterialLibrary";

        /// <summary>
        /// Find the current my favorite material library location.
        /// </summary>
        public static string GetMyFavMatLib(string productRegRoot)
        {
            // Check if the custom file exists
            string MyFavMatLibFile = MatLibUtil.GetMyFavoriteMatLibFromRegistry(productRegRoot);

            // In case it doesn't exist, use the default file
            if (string.IsNullOrEmpty(MyFavMatLibFile) || File.Exists(MyFavMatLibFile) == false )
            {
                // Reached when the registry value is empty or names a file that no longer exists;
                // the default path is returned without checking that it exists.
                MyFavMatLibFile = MatLibUtil.GetDefaultMyFavoriteMatLib(productRegRoot);
            }

            return MyFavMatLibFile;
        }

        // External callers should always call GetMyFavMatLib()
        // to get my favorite material library location.
        public static string GetMyFavoriteMatLibFromRegistry(string productRegRoot)
        {
            // Opened with false here and with true in SetMyFavoriteMatLibInRegistry, which writes
            // to the key.
            using (RegistryKey key = Migrator.GetProfileGeneralRegKey(productRegRoot, null, false))
            {
                if ( MigUtil.Verify(key != null) )
                {
                    // The as-cast gives null instead of string.Empty if the value is stored as a
                    // non-string kind, such as a DWORD.
                    return key.GetValue(MyFavMatLibRegKey, string.Empty) as string;
                }
            }
            return string.Empty;
        }

        // This is called by external callers to change MyFavMatLib location in current reg path.
        public static bool SetMyFavoriteMatLibInRegistry(string productRegRoot, string location)
        {
            using (RegistryKey key = Migrator.GetProfileGeneralRegKey(productRegRoot, null, true))
            {
                if ( MigUtil.Verify(key != null) )
                {
                    // Written as a REG_SZ string; the result is false only when the key could not
                    // be opened.
                    key.SetValue(MyFavMatLibRegKey, location, RegistryValueKind.String);
                    return true;
                }
            }
            return false;
        }

        public static string GetDefaultMyFavoriteMatLib(string productRegRoot)
        {
            // With a roaming root of C:\R the default path is
            // C:\R\Materials\FavoriteMaterials.adsklib.
            string roamFolder = MigUtil.GetRoamableRootFolder(productRegRoot);  	// Current User - Application Data Folder;

            return Path.Combine(Path.Combine(roamFolder, MyFavMatLibFolder), MyFavMatLibFileName);
        }

        public static List<UserMatLibEntry> GetUserLibrariesFromProfileStorage(string awsFile)
        {
            ProfileStorageFileParser parser = new ProfileStorageFileParser(awsFile);
            parser.Parse();

            XmlNode ndMatBrws = parser.MaterailBrowserSection;
            // Null, not an empty list, is returned when the section, the state attribute or its
            // text is missing, so callers must check for null.
            if(ndMatBrws == null) return null;

            // Only the first MaterialBrowserPalette child carrying the MaterialBrowserState
            // attribute is used.
            XmlNode ndBrwsState = ndMatBrws.SelectSingleNode("MaterialBrowserPalette/@MaterialBrowserState");
            if(ndBrwsState == null) return null;

            string brwsStateStr = ndBrwsState.Value;
            if(string.IsNullOrEmpty(brwsStateStr)) return null;

            MaterialBrowserStateParser mtlStateParser = new MaterialBrowserStateParser();
            mtlStateParser.Parse(brwsStateStr);
            return mtlStateParser.UserLibraries;            
        }

        public static bool SetUserLibrariesToProfileStorage(string awsFile, List<UserMatLibEntry> userLibs)
        {
            ProfileStorageFileParser parser = new ProfileStorageFileParser(awsFile);
            parser.Parse();

            XmlNode ndMatBrws = parser.MaterailBrowserSection;
            if(ndMatBrws == null) return false;

            XmlNode ndBrwsState = ndMatBrws.SelectSingleNode("MaterialBrowserPalette/@MaterialBrowserState");
            if(ndBrwsState == null) return false;

            string brwsStateStr = ndBrwsState.Value;
            if(string.IsNullOrEmpty(brwsStateStr)) return false;

            MaterialBrowserStateParser mtlStateParser = new MaterialBrowserStateParser();
            mtlStateParser.Parse(brwsStateStr);
            // The whole list is replaced by userLibs; nothing is merged with the existing entries.
            mtlStateParser.UserLibraries = userLibs;
            // The re-serialized state XML is stored as attribute text, so it is escaped when the
            // file is written.
            ndBrwsState.Value = mtlStateParser.XmlDoc.InnerXml;

            // The early false returns all happen before this point, so a failed lookup never leads
            // to a Save call.
            parser.Save();
            return true;
        }

        public static StringCollection GetDependencyFilesFromMatLib(string matLibFile)
        {
            // A missing file and a parser exception both give an empty collection, so callers
            // cannot tell a failure from a library with no dependencies.
            if(File.Exists(matLibFile) == false)
                return new StringCollection();

            try
            {
                return MaterialLibraryParser.GetDependencyFiles(matLibFile);
            }
            catch(System.Exception)
            {
                return new StringCollection();
            }
        }
    }
}
