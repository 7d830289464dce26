using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;

    public class MatLibExporter:Logable
    {
        /// <summary>
        /// Gets or sets this product.
        /// </summary>
        /// <value>This product.</value>
        protected ProductInfo ThisProduct { get; set; }

        /// <summary>
        /// Gets or sets the package.
        /// </summary>
        /// <value>The package.</value>
        protected MatLibFilePackage Package { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether we should include network files.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if we include network files; otherwise, <c>false</c>.
        /// </value>
        protected bool IncludeNetworkFiles { get; set; }

        /// <summary>
        /// Gets or sets all search paths.
        /// </summary>
        /// <value>All search paths.</value>
        protected IList<string> AllSearchPaths { get; set; }

        /// <summary>
        /// Initializes a new instance of the MatLibExporter class.
        /// </summary>
        /// <param name="thisProduct">The this product.</param>
        /// <param name="logger">The logger.</param>
        public MatLibExporter(ProductInfo thisProduct, IFileLog logger)
            : base(logger)
        {
            this.ThisProduct = thisProduct;
            this.Package = new MatLibFilePackage();
        }

        /// <summary>
        /// Exports.
        /// </summary>
        /// <param name="bIncludeNetworkFiles">if set to <c>true</c> [b include network files].</param>
        public void Export(bool bIncludeNetworkFiles)
        {
            this.IncludeNetworkFiles = bIncludeNetworkFiles;
            this.LogHelper.LogMessage("Include network files is set to: {0}.", this.IncludeNetworkFiles.ToString());
            this.CollectLibraries();
            this.AddLibrariesToZip();
            this.PersistToDataFile();
        }

        /// <summary>
        /// Determines whether the file is valid for export.
        /// </summary>
        /// <param name="file">The file.</param>
        /// <returns>
        /// 	<c>true</c> if is valid; otherwise, <c>false</c>.
        /// </returns>
        public bool IsValidFile(string file)
        {
            if (File.Exists(file))
            {
                if (!this.IncludeNetworkFiles && MigUtil.IsNetworkPath(file))
                {
                    this.LogHelper.LogMessage("Network file is excluded: {0}.", file);
                    return false;
                }

                return true;
            }

            this.LogHelper.LogMessage("File is not valid: {0}.", file);
            return false;
        }

        /// <summary>
        /// Resolves the file by acad search path.
        /// </summary>
        /// <param name="file">The file.</param>
        /// <returns></returns>
        protected string ResolveFile(string file)
        {
            if (!File.Exists(file))
            {
                if (this.AllSearchPaths == null)
                {
                    this.AllSearchPaths = Migrator.GetAllProfileSupportFileSearchPaths(this.ThisProduct.isAcad, this.ThisProduct.m_regRootKey);
                    this.AllSearchPaths.Add(MigUtil.GetAppInstallDir(this.ThisProduct.m_regRootKey));

                    foreach (string path in Migrator.GetAllProfileTextureMapSearchPaths(this.ThisProduct.m_regRootKey))
                        this.AllSearchPaths.Add(path);

                    this.AllSearchPaths = this.AllSearchPaths.Distinct(StringComparer.OrdinalIgnoreCase).ToList();
                }

                file = Migrator.SearchFirstFile(Path.GetFileName(file), this.AllSearchPaths);
                if (string.IsNullOrEmpty(file))
                    return string.Empty;
            }

            if (this.IsValidFile(file))
            {
                this.LogHelper.LogMessage("File is found: {0}.", file);
                return file;
            }

            this.LogHelper.LogMessage("File is not resolved: {0}.", file);   
            
            return string.Empty;
        }

        /// <summary>
        /// Collects the libraries.
        /// </summary>
        private void CollectLibraries()
        {
            this.GetMyMatLibInfo();
            // Not to collect user material libraries as version 2009 automatically logs all user material libraries.
        }

        /// <summary>
        /// Gets my mat lib info.
        /// </summary>
        protected void GetMyMatLibInfo()
        {
            string matLibFile = MatLibUtil.GetMyFavMatLib(this.ThisProduct.m_regRootKey);
            if (this.IsValidFile(matLibFile))
            {
                this.Package.MyFavMaterialLibrary = MyFavMatLibFileInfo.CreateFrom(matLibFile, this.ResolveFile);
                this.LogHelper.LogMessage("My favorite material library was found: {0}.", matLibFile);
            }
        }

        /// <summary>
        /// Gets the user mat lib info.
        /// </summary>
        protected void GetUserMatLibInfo()
        {
            string[] profiles = ProfileUtil.GetProfiles(this.ThisProduct.m_regRootKey);
            if (profiles == null || profiles.Length == 0)
                return;

            foreach (string profile in profiles)
            {
                string profileStorageFile = ProfileUtil.GetProfileStorageFile(this.ThisProduct.m_regRootKey, profile);
                if (File.Exists(profileStorageFile))
                {
                    List<UserMatLibEntry> entries = MatLibUtil.GetUserLibrariesFromProfileStorage(profileStorageFile);

                    if (entries == null)
                        continue;

                    foreach (UserMatLibEntry entry in entries)
                    {
                        if (!MigUtil.Verify(!string.IsNullOrEmpty(entry.Path)))
                            continue;

                        UserMatLibFileInfo record = this.Package.GetUserLibraryByPath(entry.Path);
                        if (record != null)
                            record.Profiles.Add(profile);
                        else if (this.IsValidFile(entry.Path))
                            this.Package.AddUserMatLib(UserMatLibFileInfo.CreateFrom(entry, profile, this.ResolveFile));
                    }
                }
            }
        }

        /// <summary>
        /// Adds the libraries to zip files.
        /// </summary>
        private void AddLibrariesToZip()
        {
            if (this.Package.MyFavMaterialLibrary != null)
                this.AddLibraryToZip(this.Package.MyFavMaterialLibrary);

            foreach (UserMatLibFileInfo lib in this.Package.UserMaterialLibraries)
                this.AddLibraryToZip(lib);
        }

        /// <summary>
        /// Adds the library to zip.
        /// </summary>
        /// <param name="lib">The lib.</param>
        private void AddLibraryToZip(MatLibFileInfo lib)
        {
            this.ThisProduct.zipInt.addFileToZip(lib.Path);
            this.LogHelper.LogMessage("Material library is added to the zip: {0}.", lib.Path);
            foreach (string file in lib.DependencyFiles)
            {
                this.ThisProduct.zipInt.addFileToZip(file);
                this.LogHelper.LogMessage("Dependency file is added to the zip: {0}.", file);
            }
        }

        /// <summary>
        /// Persists to data file.
        /// </summary>
        private void PersistToDataFile()
        {
            this.ThisProduct.dataFile.MaterialLibraryFiles = this.Package;
        }
    }
}
