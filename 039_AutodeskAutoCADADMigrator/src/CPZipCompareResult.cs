/*
 * Holds the outcome of a zip comparison: an MD5 flag and the folder-level result of the extracted
 * contents. IsSame returns true at once when MD5Same is set and otherwise defers to the folder
 * result. The constructor seeds an empty folder result for the same two paths. DumpXmlNodes writes
 * a ZipCompareRoot with the lowercased paths, then lists added and removed file names and, for
 * modified files, nests each file's own comparison dump.
 */
using System;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class CPZipCompareResult : ICompareResult
    {
        public bool MD5Same;
        string m_baseLocation;
        string m_refLocation;
        internal CPFolderCompareResult m_folderChanges;

        public CPZipCompareResult(string baseZipFile, string refZipFile)
        {
            m_baseLocation = baseZipFile;
            m_refLocation = refZipFile;
            m_folderChanges = new CPFolderCompareResult(m_baseLocation, m_refLocation);
        }
        public bool IsSame()
        {
            if (MD5Same)
            {
                return true;
            }
            else
            {
                return this.m_folderChanges.IsSame();
            }
        }

        public XmlNode[] DumpXmlNodes(XmlDocument document)
        {
            XmlElement root = document.CreateElement("ZipCompareRoot");
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_baseLocation.ToLower()));
            // The attribute is created with the base path, but its Value is then replaced, so
            // ReferenceFile ends up holding the lowercased reference path.
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ReferenceFile", m_baseLocation.ToLower())).Value = m_refLocation.ToLower();
            if (IsSame())
            {
                root.InnerText = "Same!";
            }
            else
            {
                if (m_folderChanges.AddedFiles.Count > 0)
                {
                    XmlNode addedFiles = document.CreateElement("AddedFiles");
                    root.AppendChild(addedFiles);
                    foreach (string s in m_folderChanges.AddedFiles)
                    {
                        XmlNode fileNode = XmlUtility.CreateXmlNode(document, "Filename", s);
                        addedFiles.AppendChild(fileNode);
                    }
                }
                if (m_folderChanges.RemovedFiles.Count > 0)
                {
                    XmlNode removedFiles = document.CreateElement("RemovedFiles");
                    root.AppendChild(removedFiles);
                    foreach (string s in m_folderChanges.RemovedFiles)
                    {
                        XmlNode fileNode = XmlUtility.CreateXmlNode(document, "Filename", s);
                        removedFiles.AppendChild(fileNode);
                    }
                }
                if (m_folderChanges.ModifiedFiles.Count > 0)
                {
                    XmlNode modifiedFiles = document.CreateElement("ModifiedFiles");
                    root.AppendChild(modifiedFiles);
                    // Each modified file becomes a Filename element. Its text is the file name,
                    // and the nodes from that file's own result are appended as its children.
                    foreach (CPFileCompareModifyInfo info in m_folderChanges.ModifiedFiles)
                    {
                        XmlNode fileNode = XmlUtility.CreateXmlNode(document, "Filename", info.FileName);
                        foreach (XmlNode xmlNode in info.Result.DumpXmlNodes(document))
                        {
                            fileNode.AppendChild(xmlNode);
                        }
                        modifiedFiles.AppendChild(fileNode);
                    }
                     
                }
            }
            return new XmlNode[] { root };
        }
    }
}
