/*
 * Copies the favorite material library named in the source product's registry to the target's
 * default location and records that path in the target registry.
 */
using System.IO;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using XmlNode = System.Xml.XmlNode;
    using XmlDocument = System.Xml.XmlDocument;
    using XmlNodeList = System.Xml.XmlNodeList;
    using XmlNamespaceManager = System.Xml.XmlNamespaceManager;
    using XmlNodeType = System.Xml.XmlNodeType;
    using XmlElement = System.Xml.XmlElement;
    using XmlWriter = System.Xml.XmlWriter;
    using XmlWriterSettings = System.Xml.XmlWriterSettings;
    using MemoryStream = System.IO.MemoryStream;
    using StreamReader = System.IO.StreamReader;
    using DBG = System.Diagnostics.Debug;

    public class MyFavMatLibMigrator : MatLibMigrator
    {
        /// <summary>
        /// True only when the registry names a path and that file exists.
        /// </summary>
        public static bool IsMigratable(string productRegRoot)
        {
            string matLib = MatLibUtil.GetMyFavMatLib(productRegRoot);
            if (string.IsNullOrEmpty(matLib) || !File.Exists(matLib))
                return false;

            return true;
        }

        public MyFavMatLibMigrator(string srcProductRegRoot, string dstProductRegRoot, IFileLog logger)
            : base(srcProductRegRoot, dstProductRegRoot, logger)
        {
        }

        public MatLibMigrationResult Migrate()
        {
            MatLibMigrationResult result = new MatLibMigrationResult();

            string srcFile = MatLibUtil.GetMyFavMatLib(this.SrcProductRegRoot);
            string dstFile = MatLibUtil.GetDefaultMyFavoriteMatLib(this.TargetProductRegRoot);

            this.LogHelper.LogMessage("Source favorite material libarary: {0}.", srcFile);
            this.LogHelper.LogMessage("Target favorite material libarary: {0}.", dstFile);
            
            // Both paths are recorded even when nothing is migrated.
            result.SourceLib = srcFile;
            result.TargetLib = dstFile;

            // A missing source leaves IsMigrated false and touches neither the target file nor the
            // registry.
            if(MyFavMatLibMigrator.IsMigratable(this.SrcProductRegRoot))
            {
                CachedFileCopier.Copy(srcFile, dstFile, true);
                MigUtil.Verify(MatLibUtil.SetMyFavoriteMatLibInRegistry(this.TargetProductRegRoot, dstFile));
                // The registry call's result goes only to MigUtil.Verify, so IsMigrated is set
                // whenever both calls return.
                result.IsMigrated = true;
            }

            return result;
        }
    }
}
