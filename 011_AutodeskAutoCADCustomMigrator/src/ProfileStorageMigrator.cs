using System;
using System.IO;
using System.Xml;
using Autodesk.AutoCAD.CustomMigrator.Log;
using Autodesk.AutoCAD.CustomMigrator.Util;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// The <c>ProfileStorageBackuper</c> class is used to backup ACAD default profile storage file.
    /// <para />
    /// </summary>
    public class ProfileStorageBackuper
    {
        /// <summary>
        /// If user has touched the "C3Dxxx default.ams" file, we will backup it
        /// to a new profile file. When the user reset the profile, the custom AWS
        /// file will not be touched. In this way, the user's new customizations
        /// since the last product migration are not lost.
        /// </summary>
        public virtual bool Backup(string regRootKey, string sourceProfileName, string backupProfileName)
        {
            try
            {
                // default profile file of target product
                string srcPSF = ProfileUtil.GetProfileStorageFile(regRootKey, sourceProfileName);
                string bkPSF = ProfileUtil.GetDefaultProfileStorageFile(regRootKey, backupProfileName);

                // An existing backup file is kept, so edits made since an earlier migration are
                // not overwritten. The registry still points at it afterwards.
                if (File.Exists(srcPSF) && !File.Exists(bkPSF))
                {
                    CachedFileCopier.Copy(srcPSF, bkPSF, false);
                }
                // This runs even when the source file was missing and nothing was copied, so the
                // registry can point at a file that does not exist.
                ProfileUtil.SetProfileStorageFileToRegistry(regRootKey, backupProfileName, bkPSF);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
    /// <summary>
    /// The <c>ProfileStorageMigrator</c> class is used to migrate ACAD profile storage file settings.
    /// <para />
    /// </summary>
    public class ProfileStorageMigrator : Logable
    {
        protected string SrcProdRegKey { get; set; }
        protected string DstProdRegKey { get; set; }
        protected string ProfileName { get; set; }
        protected ProfileStorageFileParser SrcParser { get; set; }
        protected ProfileStorageFileParser DstParser { get; set; }
        public bool ShouldMigrateProperties { get; set; }
        public bool ShouldMigrateToolPaletteGroups { get; set; }

        /// <summary>
        /// The logger must also implement IXmlLog, or the cast throws.
        /// </summary>
        public ProfileStorageMigrator(IFileLog logger, string srcRegRootKey, string dstRegRootKey, string profileName) : base((IXmlLog)logger)
        {
            SrcProdRegKey = srcRegRootKey;
            DstProdRegKey = dstRegRootKey;
            ProfileName = profileName;
            ShouldMigrateProperties = true;
            ShouldMigrateToolPaletteGroups = true;
        }

        /// <summary>
        /// In case the AWS file is invalid in source product, we use the default shipped AWS file.
        /// </summary>
        public virtual bool CopyShippedProfileStorageFile()
        {
            try
            {
                string shippedPSF = GetShippedProfileStorage();
                LogHelper.LogMessage("Shipped AWS: {0}", shippedPSF);
                // A missing shipped file is logged both to the trace and to the summary report,
                // and the target is left untouched.
                if (!MigUtil.Verify(File.Exists(shippedPSF)))
                {
                    LogHelper.LogMessage("Shipped AWS doesn't exist: {0}.\n Copy shipped profile storage file aborted.", shippedPSF);
                    string message = string.Format(ProfileMigrator.LocalResources.GetString("LOG_AWS_COPY_SHIPPEDAWS"), shippedPSF);
                    SummaryReportLogUtil.LogData.AddProfileXMLElement(ProfileName, SummaryReportLogSection.ProfileStorage, LogOperation.Message, SummaryReportLogCategory.Error, message);
                    return false;
                }

                //
                // Copy shipped profile storage file to target location.
                //
                string dstPSF = ProfileUtil.GetProfileStorageFile(DstProdRegKey, ProfileName);
                // Copy and force overwrite the target AWS file.
                CachedFileCopier.Copy(shippedPSF, dstPSF, overwrite: true, verify: true);
                // Write the target location of PSF to registry.
                ProfileUtil.SetProfileStorageFileToRegistry(DstProdRegKey, ProfileName, dstPSF);
                LogHelper.LogMessage("Shipped AWS was copied to target location: {0}.\n The location of profile is written to the registry.",
                    dstPSF);
                return true;
            }
            catch (Exception ex)
            {
                SummaryReportLogUtil.LogData.AddProfileXMLElement(ProfileName, SummaryReportLogSection.ProfileStorage, LogOperation.Message, SummaryReportLogCategory.Error, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Retrieve shipped profile storage file for target product.
        /// </summary>
        protected virtual string GetShippedProfileStorage()
        {
            return ProfileUtil.GetShippedProfileStorageFile(DstProdRegKey);
        }

        /// <summary>
        /// Migrate profile storage file settings.
        /// </summary>
        public bool Migrate()
        {
            // Returns false when there is no source storage file or when any step throws. The
            // target is saved only after every selected step has finished.
            try
            {
                LogHelper.LogMessage("Start migrating profile storage file.");
                if (ParseStorageFiles())
                {
                    // Migrate profile storage file
                    MigrationImpl();
                    DstParser.Save();
                    LogHelper.LogMessage("Migrating profile storage file completed.");
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                string message = @"Exceptin occured in migrating profile storage file: " + ex.ToString();
                LogHelper.LogMessage(message);
                SummaryReportLogUtil.LogData.AddProfileXMLElement(ProfileName, SummaryReportLogSection.ProfileStorage, LogOperation.Message, SummaryReportLogCategory.Error, ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Parse source and target profile storage files.
        /// </summary>
        protected virtual bool ParseStorageFiles()
        {
            // Parsers are created once per instance, so a later call reuses them and does not
            // reread the files.
            if (SrcParser != null || DstParser != null)
                return true;

            //
            // If there exist multiple profiles in current migration, the Source and Target 
            // profile storage files should be distinguished for each profile.
            //
            string srcPSF = ProfileUtil.GetProfileStorageFileFromRegistry(SrcProdRegKey, ProfileName);
            string dstPSF = ProfileUtil.GetProfileStorageFileFromRegistry(DstProdRegKey, ProfileName);
            LogHelper.LogMessage("Source profile storage file: {0}", srcPSF);
            LogHelper.LogMessage("Target profile storage file: {0}", dstPSF);

            if (File.Exists(srcPSF))
            {
                LogHelper.LogMessage("Source profile storage file exists.");
                SrcParser = new ProfileStorageFileParser(srcPSF);
                // The target file is parsed here without an existence check. If it is missing, the
                // parse throws and Migrate catches the error.
                DstParser = new ProfileStorageFileParser(dstPSF);
                SrcParser.Parse();
                DstParser.Parse();
                LogHelper.LogMessage("Source and target profile storage file successfully loaded.");
                SummaryReportLogUtil.LogData.AddProfileXMLElement(ProfileName, SummaryReportLogSection.ProfileStorage, LogOperation.Message, SummaryReportLogCategory.FromPath, srcPSF);
                SummaryReportLogUtil.LogData.AddProfileXMLElement(ProfileName, SummaryReportLogSection.ProfileStorage, LogOperation.Message, SummaryReportLogCategory.ToPath, dstPSF);
                return true;
            }
            else
            {
                LogHelper.LogMessage("Source profile doesn't exist. Profile storage file migration is aborted.");
                return false;
            }
        }

        /// <summary>
        /// Settings listed here are those we want to migration by default.
        /// Thus when we add or remove a setting, we should do some changes
        /// to the code here.
        /// </summary>
        protected virtual void MigrationImpl()
        {
            // Each flag controls two steps as a pair; the startup settings cannot be migrated
            // without the properties.
            if (ShouldMigrateProperties)
            {
                MigrateProperties();
                MigrateStartUpInfo();
            }

            if (ShouldMigrateToolPaletteGroups)
            {
                MigratePaletteSchemes();
                MigrateToolsInfo();
            }
        }

        /// <summary>
        /// Profile properties are names desccribed in the xml file. Most of them are
        /// also in registry, but there are still some exceptions.
        /// For example, tool palette and author palette properties needn't to be saved
        /// to registry. The profile description is also only saved in xml profile storage file.
        /// Thus we need to migrate these profile properties from xml files.
        /// </summary>
        protected virtual void MigrateProperties()
        {
            // Copies the source name and description over the target's own values.
            DstParser.ProfileName = SrcParser.ProfileName;
            DstParser.ProfileDescription = SrcParser.ProfileDescription;
            LogHelper.LogMessage("Properties are migrated.");
        }

        /// <summary>
        /// StartUp Info contains:
        /// 1. Start old drawing fail
        /// 2. On startup, follow hyperlink
        /// </summary>
        protected void MigrateStartUpInfo()
        {
            XmlNode srcAcApDataNode = SrcParser.AcApDataSection;
            if (srcAcApDataNode != null)
            {
                // A source without StartupInfo gives null, and the step is then skipped,
                // leaving the target's own StartupInfo as it is.
                XmlNode srcStartUp = srcAcApDataNode.SelectSingleNode("StartupInfo");
                XmlNode dstAcApDataNode = DstParser.GetAcApDataSection();
                if (srcStartUp == null || dstAcApDataNode == null)
                {
                    // Without a target AcApData section the step is skipped, yet the completion
                    // message is still not logged.
                    return;
                }

                XmlNode dstStartUp = dstAcApDataNode.SelectSingleNode("StartupInfo");
                if (dstStartUp == null)
                {
                    // The node is imported because a node from another XmlDocument cannot be
                    // appended directly.
                    XmlNode node = DstParser.XmlDoc.ImportNode(srcStartUp, true);
                    dstAcApDataNode.AppendChild(node);
                }
                else
                {
                    dstAcApDataNode.ReplaceChild(DstParser.XmlDoc.ImportNode(srcStartUp, true),
                        dstStartUp);
                }
            }
            LogHelper.LogMessage("Startup Info is migrated.");
        }

        /// <summary>
        /// The ToolsInfo contains the tools settings of Content Builder and MCAD migration option.
        /// </summary>
        protected void MigrateToolsInfo()
        {
            XmlNode srcAcApDataNode = SrcParser.AcApDataSection;
            if (srcAcApDataNode != null)
            {
                // Same rule as StartupInfo: a missing source ToolsInfo node skips the step.
                XmlNode srcToolsInfo = srcAcApDataNode.SelectSingleNode("ToolsInfo");
                XmlNode dstAcApDataNode = DstParser.GetAcApDataSection();
                if (srcToolsInfo == null || dstAcApDataNode == null)
                {
                    return;
                }

                XmlNode dstToolsInfo = dstAcApDataNode.SelectSingleNode("ToolsInfo");
                if (dstToolsInfo == null)
                {
                    XmlNode node = DstParser.XmlDoc.ImportNode(srcToolsInfo, true);
                    dstAcApDataNode.AppendChild(node);
                }
                else
                {
                    dstAcApDataNode.ReplaceChild(DstParser.XmlDoc.ImportNode(srcToolsInfo, true),
                        dstToolsInfo);
                }
            }
            LogHelper.LogMessage("Tools Info are migrated.");
        }

        /// <summary>
        /// Copy the Tool Palette and Author Palette Palette Groups from source profile storage
        /// file to target profile storage file.
        /// Note: We may add to or delete from target profile storage file.
        /// Another thing need to take care of is: if cui file doesn't exist, the tool palette group
        /// will not be displayed even if the PaletteScheme element has value.
        /// </summary>
        protected void MigratePaletteSchemes()
        {
            XmlNode srcStorageRootSection = SrcParser.StorageRootSection;
            XmlNode dstStorageRootSection = DstParser.StorageRootSection;

            // The schemes are copied only when both root sections exist; otherwise nothing
            // changes, but the step is still logged as done.
            if (srcStorageRootSection != null && dstStorageRootSection != null)
            {
                XmlNode srcPaletteScheme = srcStorageRootSection.SelectSingleNode("ToolPaletteScheme");
                // Copy ToolPaletteScheme
                if (srcPaletteScheme != null)
                {
                    // The source scheme replaces the whole target scheme, so palette groups that
                    // exist only in the target are lost.
                    XmlNode newDstToolPaletteScheme = DstParser.XmlDoc.ImportNode(srcPaletteScheme, true);
                    XmlNode dstPaletteScheme = dstStorageRootSection.SelectSingleNode("ToolPaletteScheme");
                    if (dstPaletteScheme == null)
                    {
                        dstStorageRootSection.AppendChild(newDstToolPaletteScheme);
                    }
                    else
                    {
                        dstStorageRootSection.ReplaceChild(newDstToolPaletteScheme, dstPaletteScheme);
                    }
                }

                // Copy AuthorPaletteScheme
                XmlNode srcAuthorPaletteScheme = srcStorageRootSection.SelectSingleNode("AuthorPaletteScheme");
                if (srcAuthorPaletteScheme != null)
                {
                    XmlNode newDstAuthorPaletteScheme = DstParser.XmlDoc.ImportNode(srcAuthorPaletteScheme, true);
                    XmlNode dstAuthorPaletteScheme = dstStorageRootSection.SelectSingleNode("AuthorPaletteScheme");
                    if (dstAuthorPaletteScheme == null)
                    {
                        dstStorageRootSection.AppendChild(newDstAuthorPaletteScheme);
                    }
                    else
                    {
                        dstStorageRootSection.ReplaceChild(newDstAuthorPaletteScheme, dstAuthorPaletteScheme);
                    }
                }
            }
            LogHelper.LogMessage("Tool Palette and Author Palette Schemes are migrated.");
        }
    }
}
