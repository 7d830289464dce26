/*
 * Compares two lists of file paths by bare file name, then compares each matched pair in content
 * and reports the differences as XML. The constructor checks that every path exists. Compare pairs
 * base files with reference files through findFileIn and fills a CPFileGroupCompareResult, and
 * DumpXmlNodes turns that result into one XML element. Unmatched base files become removed,
 * unmatched reference files become added, and matched pairs are kept only when CPCompare finds a
 * difference.
 */
using System.Collections.Specialized;
using System.Collections.Generic;
using System;
using System.IO;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// One entry of ModifiedFiles: the matched base and reference paths plus the nested result from
    /// CPCompare for that pair.
    /// </summary>
    public class CPFileGroupCompareModifyInfo
    {
        public string BaseFileName;
        public string RefFileName;
        public ICompareResult Result;

        public CPFileGroupCompareModifyInfo(string baseFileName, string refFileName, ICompareResult result)
        {
            this.BaseFileName = baseFileName;
            this.RefFileName = refFileName;
            this.Result = result;
        }
    }

    /// <summary>
    /// Collects the three kinds of differences; Compare fills it and DumpXmlNodes reads it.
    /// </summary>
    public class CPFileGroupCompareResult : ICompareResult
    {
        public StringCollection AddedFiles = new StringCollection();
        public StringCollection RemovedFiles = new StringCollection();
        public List<CPFileGroupCompareModifyInfo> ModifiedFiles = new List<CPFileGroupCompareModifyInfo>();

        /// <summary>
        /// return true if all members are empty
        /// </summary>
        /// <returns></returns>
        public bool IsSame()
        {
            return (this.AddedFiles.Count == 0 && this.RemovedFiles.Count == 0 && this.ModifiedFiles.Count == 0);
        }

        public XmlNode[] DumpXmlNodes(XmlDocument document)
        {
            // The root is returned alone in a one-element array; when no list has entries it holds
            // just the text "Same!" and no children.
            XmlElement root = document.CreateElement("FilesGroupCompareRoot");
            if (this.IsSame())
            {
                root.InnerText = "Same!";
            }
            else
            {
                // A section element is written only for a non-empty list, so an absent AddedFiles,
                // RemovedFiles or ModifiedFiles element means that list was empty.
                if (this.AddedFiles.Count > 0)
                {
                    XmlNode node = document.CreateElement("AddedFiles");
                    root.AppendChild(node);
                    foreach (string file in this.AddedFiles)
                    {
                        XmlNode filenode = XmlUtility.CreateXmlNode(document, "Filename", file);
                        node.AppendChild(filenode);
                    }
                }

                if (this.RemovedFiles.Count > 0)
                {
                    XmlNode node = document.CreateElement("RemovedFiles");
                    root.AppendChild(node);
                    foreach (string file in this.RemovedFiles)
                    {
                        XmlNode filenode = XmlUtility.CreateXmlNode(document, "Filename", file);
                        node.AppendChild(filenode);
                    }
                }

                if (this.ModifiedFiles.Count > 0)
                {
                    XmlNode node = document.CreateElement("ModifiedFiles");
                    root.AppendChild(node);
                    foreach (CPFileGroupCompareModifyInfo info in this.ModifiedFiles)
                    {
                        // Only the base path names a modified entry; the nested result nodes from
                        // the pair's own comparison are appended under this Filename node.
                        XmlNode filenode = XmlUtility.CreateXmlNode(document, "Filename", info.BaseFileName);
                        XmlNode[] results = info.Result.DumpXmlNodes(document);
                        foreach (XmlNode compareresult in results)
                        {
                            filenode.AppendChild(compareresult);
                        }
                        node.AppendChild(filenode);
                    }
                }
            }

            return (new XmlNode[] { root });
        }
    }

    /// <summary>
    /// compare two groups of files without considering the files specific path, only the file name will be used to match files.
    /// If a file can not be found in reference files list, it will be put into removedFiles list.
    /// If a file can not be found in base files list, it will be put into addedFiles list.
    /// 
    /// Then compare every file found, using the CPCompare class, and the result will be stored in the
    /// result.ModifiedFiles list
    /// </summary>
    public class CPFileGroupCompare : ICompare
    {
        /// <summary>
        /// Every path in both arrays must exist when the object is built; the first missing one
        /// throws FileNotFoundException and nothing is compared. The arrays are kept by reference,
        /// not copied.
        /// </summary>
        public CPFileGroupCompare(string[] basefilesFullPath, string[] reffilesFullPath)
        {
            m_basefiles = basefilesFullPath;
            m_reffiles = reffilesFullPath;

            foreach (string file in basefilesFullPath)
            {
                if (!File.Exists(file))
                {
                    throw new FileNotFoundException("File not exist: " + file);
                }
            }

            foreach (string file in reffilesFullPath)
            {
                if (!File.Exists(file))
                {
                    throw new FileNotFoundException("File not exist: " + file);
                }
            }
        }

        public ICompareResult Compare()
        {
            CPFileGroupCompareResult result = new CPFileGroupCompareResult();

            // Each base file is looked up by name in the reference list; a match is compared in
            // content, a miss is recorded as removed.
            foreach (string basefile in this.m_basefiles)
            {
                string foundFile = string.Empty;
                if (this.findFileIn(basefile, this.m_reffiles, out foundFile))
                {
                    CPCompare ccp = new CPCompare(basefile, foundFile);
                    ICompareResult ccr = ccp.Compare();
                    // Pairs whose comparison reports no difference are dropped, so ModifiedFiles
                    // lists only changed pairs.
                    if (!ccr.IsSame())
                    {
                        result.ModifiedFiles.Add(new CPFileGroupCompareModifyInfo(basefile, foundFile, ccr));
                    }
                }
                else
                {
                    result.RemovedFiles.Add(basefile);
                }
            }

            // A second pass in the other direction finds reference files whose name appears
            // nowhere among the base files; matched names were already handled above.
            foreach (string reffile in this.m_reffiles)
            {
                string foundFile = string.Empty;
                if (!this.findFileIn(reffile, this.m_basefiles, out foundFile))
                {
                    result.AddedFiles.Add(reffile);
                }
            }

            return result;
        }

        /// <summary>
        /// This function only matches the file name without the folder path
        /// </summary>
        /// <param name="fileFullPath"></param>
        /// <param name="filesFullPath"></param>
        /// <param name="foundFile"></param>
        /// <returns></returns>
        private bool findFileIn(string fileFullPath, string[] filesFullPath, out string foundFile)
        {
            // Matching ignores folders and letter case, so C:\old\Acad.CUIX matches
            // D:\new\acad.cuix. The first match in array order wins, so when the searched list
            // holds duplicate names the later ones are never paired.
            foundFile = string.Empty;
            string myFileName = Path.GetFileName(fileFullPath).ToLower();
            foreach (string file in filesFullPath)
            {
                string filename = Path.GetFileName(file).ToLower();
                if (myFileName.Equals(filename))
                {
                    foundFile = file;
                    return true;
                }
            }
            return false;
        }

        string[] m_basefiles;
        string[] m_reffiles;
    }
}
