using System;
using System.IO;

using Autodesk.AutoCAD.CustomMigrator;

using System.Collections.Specialized;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Zip file extraction utility.
    /// This tool provides zip-file extraction and in-memory extracted file path search.
    /// </summary>
    public class ZipExtractUtil
    {
        private const string ExtractionSubFolder = "AdMigExtraction";

        public class ExtractResult
        {
            /// <summary>
            /// Holds the names exactly as they were requested, while ExtractedFiles holds the
            /// output paths on disk.
            /// </summary>
            public StringCollection FailedExtractFiles { get; set; }

            public StringCollection ExtractedFiles { get; set; }

            public ExtractResult()
            {
                ExtractedFiles = new StringCollection();
                FailedExtractFiles = new StringCollection();
            }

            public bool ContainsErrors 
            {
                get { return this.FailedExtractFiles.Count > 0; }
            }
        }

        public static  readonly string ExtractDir;

        static ZipExtractUtil()
        {
            // create the extraction directory at temp, if already created then quietly sink
            ExtractDir = Directory.CreateDirectory(Path.GetTempPath() + ExtractionSubFolder).FullName;
        }

        public static ExtractResult ExtractFiles(Autodesk.AutoCAD.AcZipInterface.ZipInterface zipInt, StringCollection filesToExtract)
        {
            ExtractResult result = new ExtractResult();

            foreach (string fileToExtract in filesToExtract)
            {
                string extractedFile = ExtractFile(zipInt, fileToExtract);
                if (!string.IsNullOrEmpty(extractedFile))
                {
                    result.ExtractedFiles.Add(extractedFile);
                }
                else
                {
                    result.FailedExtractFiles.Add(fileToExtract);
                }
            }

            return result;
        }

        public static string ExtractFile(Autodesk.AutoCAD.AcZipInterface.ZipInterface zipInt, string fileToExtract)
        {
            // The root is stripped so the archive entry is looked up, and written out, relative to
            // the extraction folder. For example, "C:\a\b.txt" becomes "a\b.txt".
            string fileToExtractRelative = RemovePathRoot(fileToExtract);
            try
            {
                // Extract the file to the the extract dir
                if (zipInt.unzipFile(fileToExtractRelative, ExtractDir, 1) == 0)
                {
                    // File was extracted successfully
                    return ExtractDir + @"\" + fileToExtractRelative;
                }
            }
            catch (System.Exception)
            {
                return string.Empty;
            }
            return string.Empty;
        }

        /// <summary>
        /// Remove the root path(i.e the Drive Name\ or the network path)
        /// </summary>      
        private static string RemovePathRoot(string path)
        {
            string root = Path.GetPathRoot(path);
            if ( root != null && root.Length > 0 )
                return path.Substring(root.Length);
            return path;
        }
    }
}
