/*
 * Compares two zip files, first by MD5 and then by their extracted contents. The constructor
 * throws FileNotFoundException unless both files exist. Compare sets MD5Same and returns at once
 * when the hashes match. Otherwise it extracts each archive into its own temp folder, runs
 * CPFolderCompare on the two folders, stores that folder result, and deletes the folders. Each
 * call returns the same result object created in the constructor.
 */
using System.IO;
using System.IO.Compression;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class CPZipCompare : ICompare
    {
        string m_baseLocation;
        string m_refLocation;
        CPZipCompareResult m_result;
        public CPZipCompare(string baseZipFile, string refZipFile)
        {
            if (!File.Exists(baseZipFile) || !File.Exists(refZipFile))
            {
                throw new FileNotFoundException();
            }
            m_baseLocation = baseZipFile;
            m_refLocation = refZipFile;
            m_result = new CPZipCompareResult(baseZipFile, refZipFile);
        }
        public ICompareResult Compare()
        {
            if (FileUtil.isMd5Same(m_baseLocation, m_refLocation))
            {
                m_result.MD5Same = true;
                return m_result;
            }
            string rootfolder = Path.GetTempPath();
            string baseUnZipContentFolder = getANewUnZipTempfolder(rootfolder, true);
            string refUnZipContentFolder = getANewUnZipTempfolder(rootfolder, false);
            FileUtil.UnZipToFolder(m_baseLocation, baseUnZipContentFolder);
            FileUtil.UnZipToFolder(m_refLocation, refUnZipContentFolder);
            CPFolderCompare folderCompare = new CPFolderCompare(baseUnZipContentFolder, refUnZipContentFolder);
            m_result.m_folderChanges = folderCompare.Compare() as CPFolderCompareResult;
            // Cleanup errors are swallowed, so a locked temp folder never hides the comparison
            // result.
            try
            {
                Directory.Delete(baseUnZipContentFolder, true);
                Directory.Delete(refUnZipContentFolder, true);
            }
            catch
            {
            }
            return m_result;
        }

        /// <summary>
        /// First tries to clear the fixed folder tempUnZip1 (base) or tempUnZip2 (ref) in the temp
        /// path. If that folder still exists, it appends a counter: tempUnZip11, tempUnZip12 and so
        /// on for the base. The two prefixes differ, so the base and ref folders never coincide.
        /// </summary>
        private static string getANewUnZipTempfolder(string rootfolder, bool baseFolder)
        {
            int index = 0;
            string tempUnZipBaseFolderTemp;
            if (baseFolder)
            {
                tempUnZipBaseFolderTemp = Path.Combine(rootfolder, "tempUnZip1");
            }
            else
            {
                tempUnZipBaseFolderTemp = Path.Combine(rootfolder, "tempUnZip2");
            }
            try
            {
                Directory.Delete(tempUnZipBaseFolderTemp, true);
            }
            catch
            {
            }
            string newFolder = tempUnZipBaseFolderTemp;
            while (Directory.Exists(newFolder))
            {
                index++;
                newFolder = tempUnZipBaseFolderTemp + (index).ToString();
            }
            Directory.CreateDirectory(newFolder);
            return newFolder;
        }
    }
}
