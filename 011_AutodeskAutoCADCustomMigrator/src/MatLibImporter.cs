using System;
using System.Collections.Generic;
using System.Text;
using System.IO;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;
    
    public class MatLibImporter : Logable
    {
        /// <summary>
        /// Gets or sets the zip product.
        /// </summary>
        /// <value>The zip product.</value>
        protected ProductInfo ZipProduct { get; set; }

        /// <summary>
        /// Gets or sets the local product.
        /// </summary>
        /// <value>The local product.</value>
        protected ProductInfo LocalProduct { get; set; }

        /// <summary>
        /// Gets or sets the package.
        /// </summary>
        /// <value>The package.</value>
        protected MatLibFilePackage Package { get; set; }

        /// <summary>
        /// Gets or sets the imported package.
        /// </summary>
        /// <value>The imported package.</value>
        protected MatLibFilePackage ImportedPackage { get; set; }

        private const string DependencyFileBackupFolder = "Material Dependency Files";

        /// <summary>
        /// Initializes a new instance of the MatLibImporter class.
        /// </summary>
        /// <param name="zipProduct">The zip product.</param>
        /// <param name="localProduct">The local product.</param>
        /// <param name="logger">The logger.</param>
        public MatLibImporter(ProductInfo zipProduct, ProductInfo localProduct, IFileLog logger)
            : base(logger)
        {
            this.ZipProduct = zipProduct;
            this.LocalProduct = localProduct;
        }

        /// <summary>
        /// Imports the specified package.
        /// </summary>
        /// <param name="package">The package.</param>
        /// <returns></returns>
        public bool Import(MatLibFilePackage package)
        {
            if (package == null)
                return true;

            this.Package = package;
            this.ImportedPackage = new MatLibFilePackage();

            try
            {
                this.ImportMyFavMatLib();
                this.ClearUserLibrariesFromProfiles();
                // Not to import user material libraries as version 2009 automatically logs all user material libraries.
                return true;
            }
            catch (Exception)
            {
                return false; ;
            }
        }

        /// <summary>
        /// Copies the file to target location.
        /// </summary>
        /// <param name="filePath">The file info.</param>
        /// <param name="extractedFile">The extracted file.</param>
        /// <param name="destinationFolder">The backup folder.</param>
        /// <returns></returns>
        private string CopyFileToTargetLocation(string filePath, string extractedFile, string destinationFolder)
        {
            bool copied = false;
            string copiedFilePath = string.Empty;

            // try to copy material library to original location.
            try
            {
                copiedFilePath = this.LocalProduct.EnvVars.Expand(this.ZipProduct.EnvVars.Encode(filePath));
                CachedFileCopier.Copy(extractedFile, copiedFilePath, true);
                this.LogHelper.LogMessage("File was copied from {0} to: {1}.", extractedFile, copiedFilePath);
                copied = true;
            }
            catch
            {
                // it is okay not to be able to copy the material library to its original location.
                copied = false;
            }

            // try to copy the file to the backup folder.
            if (!copied && !string.IsNullOrEmpty(destinationFolder))
            {
                try
                {
                    copiedFilePath = Path.Combine(destinationFolder, Path.GetFileName(extractedFile));
                    CachedFileCopier.Copy(extractedFile, copiedFilePath, true);
                    this.LogHelper.LogMessage("File was copied from {0} to: {1}.", extractedFile, copiedFilePath);
                    copied = true;
                }
                catch
                {
                    copied = false;
                }
            }

            if (!copied)
                return string.Empty;

            return copiedFilePath;
        }

        /// <summary>
        /// Imports my favoite material library.
        /// </summary>
        private void ImportMyFavMatLib()
        {
            if (this.Package.MyFavMaterialLibrary == null)
                return;

            var lib = this.ImportMatLib(this.Package.MyFavMaterialLibrary, string.Empty);
            this.ImportedPackage.MyFavMaterialLibrary = lib as MyFavMatLibFileInfo;
        }

        /// <summary>
        /// Imports user material libraries.
        /// </summary>
        private void ImportUserMatLib()
        {
            if (this.Package.UserMaterialLibraries.Count > 0)
            {
                string targetLocation = string.Empty;
                if (this.ImportedPackage.MyFavMaterialLibrary != null)
                    targetLocation = this.ImportedPackage.MyFavMaterialLibrary.Path;
                else
                    targetLocation = Path.GetDirectoryName(MatLibUtil.GetMyFavMatLib(this.LocalProduct.m_regRootKey));

                foreach (UserMatLibFileInfo fileInfo in this.Package.UserMaterialLibraries)
                    this.ImportedPackage.UserMaterialLibraries.Add(this.ImportMatLib(fileInfo, targetLocation) as UserMatLibFileInfo);
                
                this.UpdateProfileStorage();
            }
        }

        private void UpdateProfileStorage()
        {
            Dictionary<string, List<UserMatLibEntry>> map = new Dictionary<string, List<UserMatLibEntry>>();
            foreach (UserMatLibFileInfo libFileInfo in this.ImportedPackage.UserMaterialLibraries)
            {
                foreach (string profile in libFileInfo.Profiles)
                {
                    List<UserMatLibEntry> libs;
                    if (!map.TryGetValue(profile, out libs))
                    {
                        libs = new List<UserMatLibEntry>();
                        map[profile] = libs;
                    }

                    libs.Add(new UserMatLibEntry()
                    {
                        Name = libFileInfo.Name,
                        Path = libFileInfo.Path,
                    });
                }
            }

            foreach (KeyValuePair<string, List<UserMatLibEntry>> kvp in map)
            {
                string profileStorageFile = ProfileUtil.GetProfileStorageFile(this.LocalProduct.m_regRootKey, kvp.Key);
                if (File.Exists(profileStorageFile))
                    MatLibUtil.SetUserLibrariesToProfileStorage(profileStorageFile, kvp.Value);
            }
        }

        private void ClearUserLibrariesFromProfiles()
        {
            string[] profiles = ProfileUtil.GetProfiles(this.LocalProduct.m_regRootKey);
            if (profiles == null || profiles.Length == 0)
                return;

            foreach (string profile in profiles)
            {
                string profileStorageFile = ProfileUtil.GetProfileStorageFile(this.LocalProduct.m_regRootKey, profile);
                if (File.Exists(profileStorageFile))
                    MatLibUtil.SetUserLibrariesToProfileStorage(profileStorageFile, null);
            }
        }

        /// <summary>
        /// Extracts and imports a material library into the local machine.
        /// </summary>
        /// <param name="sourceLib">The lib file info.</param>
        /// <returns></returns>
        private MatLibFileInfo ImportMatLib(MatLibFileInfo sourceLib, string matLibBackupFolder)
        {
            MatLibFileInfo targetLib = sourceLib.Clone() as MatLibFileInfo;

            string matLibExtractedFile = ZipExtractUtil.ExtractFile(this.ZipProduct.zipInt, sourceLib.Path);
          
            this.LogHelper.LogMessage("Material Library was extracted to: {0}.", matLibExtractedFile);

            targetLib.Path = this.CopyFileToTargetLocation(sourceLib.Path, matLibExtractedFile, matLibBackupFolder);
            string dependencyFileBackupFolder = Path.Combine(Path.GetDirectoryName(targetLib.Path), DependencyFileBackupFolder);
            targetLib.DependencyFiles = this.ImportDependencyFiles(sourceLib, dependencyFileBackupFolder);

            if (!StringCollectionUtil.ContentEquals(sourceLib.DependencyFiles, targetLib.DependencyFiles, true))
                Autodesk.Autocad.MaterialLibrary.Serialization.MaterialLibraryParser.UpdateDependencyFiles(targetLib.Path, StringCollectionUtil.ToStringArray(sourceLib.DependencyFiles), StringCollectionUtil.ToStringArray(targetLib.DependencyFiles));

            return targetLib;
        }

        /// <summary>
        /// Imports the dependency files.
        /// </summary>
        /// <param name="sourceLib">The source lib.</param>
        /// <param name="dependencyFileBackupFolder">The dependency file backup folder.</param>
        /// <returns></returns>
        private StringCollection ImportDependencyFiles(MatLibFileInfo sourceLib, string dependencyFileBackupFolder)
        {
            StringCollection files = new StringCollection();
            ZipExtractUtil.ExtractResult result = ZipExtractUtil.ExtractFiles(this.ZipProduct.zipInt, sourceLib.DependencyFiles);
            if (result.ContainsErrors)
            {
                foreach (string file in result.FailedExtractFiles)
                {
                    sourceLib.DependencyFiles.Remove(file);
                    this.LogHelper.LogError(ProfileMigrator.LocalResources.GetString("ERROR_FILE_EXTRACT"), file);
                }
            }

            int removed = 0;
            for (int i = 0; i < sourceLib.DependencyFiles.Count; i++)
            {
                string target = this.CopyFileToTargetLocation(sourceLib.DependencyFiles[i], result.ExtractedFiles[i + removed], dependencyFileBackupFolder);
                if (string.IsNullOrEmpty(target))
                {
                    sourceLib.DependencyFiles.RemoveAt(i);
                    removed++;
                    i--;
                    continue;
                }

                files.Add(target);
            }

            return files;
        }
    }
}
