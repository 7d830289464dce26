/*
 * Loads a profile storage XML file into an XmlDocument, exposes chosen nodes for reading and
 * editing, and writes the document back to the same path. Parse must run first, because XmlDoc
 * stays null until then; edits stay in memory until Save.
 */
using System.Xml;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public class ProfileStorageFileParser
    {
        /// <summary>
        /// These XPaths have no leading slash, so they match only when the root element is named
        /// Profile.
        /// </summary>
        public const string XPath_Name = "Profile/Name";
        public const string XPath_Description = "Profile/Description";
        public const string XPath_StorageRoot = "Profile/StorageRoot";
        public const string Node_ToolPaletteScheme = "ToolPaletteScheme";
        public const string Node_AuthorPaletteScheme = "AuthorPaletteScheme";

        public const string XPath_AdUiTools = "Profile/StorageRoot/AcApData/AdUiTools";
        public const string ToolsInfoNode = "ToolsInfo";
        public const string StartupInfoNode = "StartupInfo";

        /// <summary>
        /// Selects MaterialBrowserPaletteSet under the Tool element whose CLSID attribute equals
        /// this fixed value.
        /// </summary>
        public const string XPath_MaterailBrowser = "Profile/StorageRoot/AcApData/AdUiTools/ToolsInfo/Tool[@CLSID='{9278AB26-9620-4FC2-87F1-E4C1187D2EEA}']/MaterialBrowserPaletteSet";

        /// <summary>
        /// Full path to the profile storage file
        /// </summary>
        public string StorageFile { get; set; }

        /// <summary>
        /// Get the Xml document that represents the profile storage file
        /// </summary>
        public XmlDocument XmlDoc { get; private set; }

        public ProfileStorageFileParser(string storageFileFullPath)
        {
            StorageFile = storageFileFullPath;
        }

        /// <summary>
        /// This method will load the lazy profile file into an xml doc
        /// for manipulation.
        /// </summary>
        public void Parse()
        {
            // A new document replaces any earlier one, so calling Parse again discards unsaved
            // edits.
            XmlDoc = new XmlDocument();
            XmlDoc.Load(StorageFile);
        }

        /// <summary>
        /// This method will save the changes to the .arg file associated with
        /// the lazy profile.
        /// </summary>
        public void Save()
        {
            XmlDoc.Save(StorageFile);
        }

        #region Query Profile properties

        public string ProfileName
        {
            // Throws NullReferenceException when Name is missing, since SelectSingleNode then
            // returns null; the setter does the same.
            get { return XmlDoc.SelectSingleNode(XPath_Name).InnerText; }
            set { XmlDoc.SelectSingleNode(XPath_Name).InnerText = value; }
        }

        public string ProfileDescription
        {
            get { return XmlDoc.SelectSingleNode(XPath_Description).InnerText; }
            set { XmlDoc.SelectSingleNode(XPath_Description).InnerText = value; }
        }

        public XmlNode StorageRootSection
        {
            get { return XmlDoc.SelectSingleNode(XPath_StorageRoot); }
        }

        public XmlNode MaterailBrowserSection
        {
            get { return XmlDoc.SelectSingleNode(XPath_MaterailBrowser); }
        }

        public XmlNode AcApDataSection
        {
            // Returns the AdUiTools element below AcApData, or null when it is absent.
            get { return XmlDoc.SelectSingleNode(XPath_AdUiTools); }
        }

        #endregion

        /// <summary>
        /// Returns the existing AdUiTools element, or creates whichever of AcApData and AdUiTools
        /// is missing under StorageRoot; returns null only when StorageRoot is absent.
        /// </summary>
        public XmlNode GetAcApDataSection()
        {
            XmlNode acApData = XmlDoc.SelectSingleNode(XPath_AdUiTools);
            if (acApData != null)
            {
                return acApData;
            }

            XmlNode storageRoot = XmlDoc.SelectSingleNode(XPath_StorageRoot);
            if (storageRoot == null)
            {
                return null;
            }

            XmlNode acApDataNode = storageRoot.SelectSingleNode("AcApData");
            if (acApDataNode == null)
            {
                acApDataNode = XmlDoc.CreateElement("AcApData");
                storageRoot.AppendChild(acApDataNode);
            }

            acApData = XmlDoc.CreateElement("AdUiTools");
            acApDataNode.AppendChild(acApData);

            return acApData;
        }
    }
}
