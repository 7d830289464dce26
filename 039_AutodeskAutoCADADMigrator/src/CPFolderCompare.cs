/*
 * Compares two folder trees file by file using paths relative to each root, with user-profile
 * folder names treated as equal. Compare lists every file under both roots recursively, optionally
 * keeps only given extensions, and runs compareFiles, which pairs files through findFile and
 * replaceUsername. Unpaired base files are recorded as removed and unpaired reference files as
 * added. Paired files that FileUtil.isMd5Same reports as different, and whose type CPCompare
 * accepts, are compared in content. The result object is created by the constructor and filled in
 * place, so a second Compare call adds to the entries of the first.
 */
using System.Collections.Specialized;
using System.Collections.Generic;
using System;
using System.IO;
using System.Xml;
using System.Linq;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// One changed file: its path relative to the reference root and its nested comparison result.
    /// </summary>
    public class CPFileCompareModifyInfo
    {
        public string FileName;
        public ICompareResult Result;

        public CPFileCompareModifyInfo(string fileName, ICompareResult result)
        {
            FileName = fileName;
            Result = result;
        }
    }

    /// <summary>
    /// Holds the added, removed and modified file lists for one pair of folders; the two roots are
    /// written as attributes when dumped.
    /// </summary>
    public class CPFolderCompareResult : ICompareResult
    {
        public StringCollection AddedFiles = new StringCollection();
        public StringCollection RemovedFiles = new StringCollection();
        public List<CPFileCompareModifyInfo> ModifiedFiles = new List<CPFileCompareModifyInfo>();

	    private string m_baseLocation;
	    private string m_refLocation;
	    public CPFolderCompareResult(string baseLocation, string refLocation) 
	    {
		    this.m_baseLocation = baseLocation;
		    this.m_refLocation = refLocation;
	    }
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
            XmlElement root = document.CreateElement("FolderCompareRoot");

            // Both folder paths are lowercased before being written, so the XML does not keep
            // their original letter case.
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFilder", m_baseLocation.ToLower()));
            root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ReferenceFolder", m_refLocation.ToLower()));

            // With no differences the root carries only the "Same!" text besides its attributes;
            // otherwise a section is added for each non-empty list.
            if (this.IsSame())
            {
                root.InnerText = "Same!";
            }
            else
            {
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
                    foreach (CPFileCompareModifyInfo info in this.ModifiedFiles)
                    {
                        // Modified entries are named by their path relative to the reference root,
                        // with the nested result nodes appended under that Filename node.
                        XmlNode filenode = XmlUtility.CreateXmlNode(document, "Filename", info.FileName);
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

    public class CPFolderCompare : ICompare
    {
	    private string m_baseLocation;
	    private string m_refLocation;
	    private CPFolderCompareResult m_result;
	    /// <summary>
	    /// An empty filter array means no extension filtering; the three-argument constructor
	    /// replaces it with the caller's array.
	    /// </summary>
	    private string[] m_filters = new string[0];
	    
	    public CPFolderCompare ( string baseFolder, string refFolder) 
	    {
		    this.m_baseLocation = baseFolder;
		    this.m_refLocation = refFolder;
		    this.m_result = new CPFolderCompareResult(baseFolder, refFolder);
	    }

	    public CPFolderCompare( string baseFolder, string refFolder, string[] filters)
	    {
		    this.m_baseLocation = baseFolder;
		    this.m_refLocation = refFolder;
		    this.m_result = new CPFolderCompareResult(baseFolder, refFolder);
		    this.m_filters = filters;
	    }

	    private CPFolderCompareResult m_theResult
	    {
		    get { return m_result; }
	    }
	    
	    public ICompareResult Compare()
	    {
		    string[] files1 = Directory.GetFiles(m_baseLocation, "*.*", SearchOption.AllDirectories);
		    string[] files2 = Directory.GetFiles(m_refLocation, "*.*", SearchOption.AllDirectories);
		    
		    // Filtering is applied to both sides alike, so files of other extensions are neither
		    // added, removed nor compared.
		    if (m_filters.Length > 0)
		    {
			    files1 = filterFiles(files1, m_filters);
			    files2 = filterFiles(files2, m_filters);
		    }
		    
		    this.compareFiles(m_baseLocation, m_refLocation, files1, files2);
		    return this.m_result;
	    }
	    
	    /// <summary>
	    /// Kept in lowercase because paths are lowercased before the EndsWith test; any path ending
	    /// this way is left out of all matching on both sides.
	    /// </summary>
	    private static string migrationDatafile = "migrationdatafile.xml";
	    
        private static string[] filterFiles(string[] files, string[] filters)
        {
            List<string> result = new List<string>();
            foreach (string file in files)
            {
                // The extension is lowercased and its dot removed before comparing with each
                // filter, so C:\x\Menu.CUIX passes the filter "cuix" or "CUIX". A file without an
                // extension yields an empty string and so passes only an empty filter.
                string ext = Path.GetExtension(file).ToLower();
                if (ext.StartsWith(".", StringComparison.Ordinal))
                {
                    ext = ext.Substring(1);
                }

                foreach (string filter in filters)
                {
                    if (ext.Equals(filter.ToLower()))
                    {
                        result.Add(file);
                    }
                }
            }

            return result.ToArray();
        }

	    private void compareFiles(string baseRootFolder, string refRootFolder, string[] baseFiles, string[] refFiles)
	    {
		    //stage 1: find removed files
		    foreach (string file in baseFiles)
		    {
			    // Each base file other than the migration data file is looked for under the
			    // reference root, giving the removed and modified entries.
			    if (!file.ToLower().EndsWith(migrationDatafile, StringComparison.Ordinal))
			    {
                    string foundFile;
				    if (!findFile(baseRootFolder, file, refRootFolder, refFiles, out foundFile))
				    {						
					    // Removed entries are stored relative to the base root with leading
					    // backslashes removed, e.g. C:\old\sub\a.cuix under C:\old gives
					    // sub\a.cuix.
					    string filename = file.Substring(baseRootFolder.Length).TrimStart(new char[]{ '\\' });
					    this.m_theResult.RemovedFiles.Add(filename);
				    }
				    else // if it could find the file, then compare the content of the file
				    {
					    // Content comparison runs only when the files differ by this test, and
					    // only for types CPCompare recognizes; a changed file of an unrecognized
					    // type is not reported.
					    if (!FileUtil.isMd5Same(file, foundFile))
					    {
                            string refFileName = foundFile.Substring(refRootFolder.Length);
                            if (CPCompare.GetInputType(file) != CPCompare.CompareType.Invalid)
                            {
                                CPCompare ccp = new CPCompare(file, foundFile);
                                CPCompareResult ccr = (CPCompareResult)ccp.Compare();
                                if (!ccr.IsSame())
                                {
                                    CPFileCompareModifyInfo finfo = new CPFileCompareModifyInfo(refFileName, ccr);
                                    this.m_theResult.ModifiedFiles.Add(finfo);
                                }
                            }
					    }
					    
				    }
			    }
		    }

		    //stage 2: find added files
		    foreach (string file in refFiles)
		    {
			    // Reference files that have a base match were handled in the first pass, so this
			    // pass records only the added ones.
			    if (!file.ToLower().EndsWith(migrationDatafile, StringComparison.Ordinal))
			    {
                    string foundFile;
				    if (!findFile(refRootFolder, file, baseRootFolder, baseFiles, out foundFile))
				    {
					    string filename = file.Substring(refRootFolder.Length).TrimStart(new char[]{ '\\' });
					    this.m_theResult.AddedFiles.Add(filename);
				    }
			    }
		    }
	    }
	    private static bool findFile(string rootFolder1, string fileName, string rootFolder2, string[] allfiles, out string foundFullPathFile)
	    {
            // Trailing backslashes are trimmed so the relative path is cut at the same place
            // whether a root was given as C:\old or C:\old\.
            rootFolder1 = rootFolder1.TrimEnd(new char[] { '\\' });
            rootFolder2 = rootFolder2.TrimEnd(new char[] { '\\' });

		    int root1len = rootFolder1.Length;
		    int root2len = rootFolder2.Length;
		    
            // Both relative paths are lowercased, so letter case never prevents a match; the first
            // hit in array order is returned.
            string fileName2 = fileName.Substring(root1len).ToLower().TrimStart(new char[] { '\\' });
		    foreach (string file in allfiles)
		    {
			    if (!file.ToLower().EndsWith(migrationDatafile, StringComparison.Ordinal))
			    {
                    string fileName1 = file.Substring(root2len).ToLower().TrimStart(new char[] { '\\' });
				    // Example: root C:\old with Users\Ann\AppData\Roaming\a.xml and root D:\new
				    // with Users\Bob\AppData\Roaming\a.xml both reduce to
				    // users\<userName>\appdata\roaming\a.xml and so match.
				    if (replaceUsername(fileName2) == replaceUsername(fileName1)) //compare ignore usernames
				    {
					    foundFullPathFile = file;
					    return true;
				    }
			    }
		    }
            foundFullPathFile = "";
		    return false;
	    }

	    /// <summary>
	    /// Replace the username with <userName>
	    /// </summary>
	    /// <param name="fileName"></param>
	    /// <returns></returns>
	    private static string replaceUsername(string fileName)
	    {
		    // The search runs on a lowercased copy and the pieces are cut from the input at the
		    // same indexes. Only the first "users\" and the first "appdata\" count; the input
		    // comes back unchanged when either is missing or appdata comes first.
		    string filename = fileName.ToLower() ;
		    string user = "users\\";
		    string appdata = "appdata\\";
		    string replaceString = "<userName>\\";
		    int usersIndex = filename.IndexOf(user, StringComparison.Ordinal);
		    if (usersIndex < 0)// if cannot find 'users'
		    {
			    return fileName; //we may compare two folders
		    }
		    else
		    {
			    int appdataIndex = filename.IndexOf(appdata, StringComparison.Ordinal);
			    if (appdataIndex < 0)
			    {
				    return fileName;
			    }
			    
			    if (appdataIndex < usersIndex)
			    {
				    return fileName;
			    }
			    
			    // Everything between users\ and appdata\ is replaced, e.g.
			    // users\ann\appdata\local\x.xml becomes users\<userName>\appdata\local\x.xml.
			    return fileName.Substring(0, usersIndex+user.Length) + replaceString + fileName.Substring(appdataIndex);
		    }
	    }
    }
}
