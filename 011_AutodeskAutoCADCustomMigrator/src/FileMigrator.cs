/*
 * Merges definitions from a source text file into a destination file, and separately copies files
 * between folder trees. MigrateFile runs the steps in order: PopulateHashTable parses each file
 * into a name-to-definition table, and the source pass also records header lines in file order.
 * MatchFileEncoding may then rewrite the destination in the source's byte-order-marked encoding.
 * Finally CompareAndAppendNewValues appends source entries that are missing from the destination
 * or that differ. Errors are caught rather than thrown and leave their message in
 * LastErrorMessage. CopyFilesToNewDir is static and shares no state with the rest.
 */
using Autodesk.AutoCAD.CustomMigrator;
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Text;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public abstract class FileMigrator
    {
        protected FileMigrator() { }

        /// <summary>
        /// Holds the message of the most recent caught exception, and each later error overwrites
        /// it. MigrateFile clears it first, so after a call it shows the last failure of that call,
        /// or is empty if there was none.
        /// </summary>
        public string LastErrorMessage { get; set; }

        /// <summary>
        /// MigrateFile
        /// this method is used to migrate a specific file
        /// </summary>
        /// <param name="srcFileName"></param>
        /// <param name="destFileName"></param>
        /// <remarks></remarks>
        public virtual StringCollection MigrateFile(string srcFileName,
                                                string destFileName)
        {
            this.LastErrorMessage = "";

            //oldLType list will have the Linetypes from the old product
            ArrayList OldLTypes = new ArrayList();
            //Read Linetype names and definitions in a hashtable
            //for the Source file
            Encoding srcEncoding;
            // The source pass also fills OldLTypes with each header line whose name was stored, in
            // file order, so later steps can walk the entries in their original order.
            Hashtable OldHashTable = this.PopulateHashTable(srcFileName, OldLTypes, out srcEncoding);
            //Read Linetype names and definitions in a hashtable
            //for the Destination file
            Encoding destEncoding;
            // The destination is parsed before any re-encoding or appending, so NewHashTable holds
            // only its original definitions; passing null skips header recording.
            Hashtable NewHashTable = this.PopulateHashTable(destFileName, null, out destEncoding);
            //match old file's encoding if future product file is not encoded.
            this.MatchFileEncoding(srcEncoding, ref destEncoding, destFileName);
            //Automatically append any Linetype definition from the old file
            //to the new file which don't exist in the new file
            //Also if the linetypes with the same names have different definitions, then override
            return this.CompareAndAppendNewValues(OldHashTable, NewHashTable, OldLTypes, destFileName, destEncoding);
        }

        /// <summary>
        /// A header is a line that doesn't start with ';', is longer than two characters and starts
        /// with '*' after leading spaces. Its definition is the lines that follow it, joined with
        /// "\r\n". The key is the header text before its first comma, trimmed, so "*DASHED ,
        /// Dashed" gives "*DASHED". An empty file name or an open failure returns an empty table,
        /// with streamEncoding left as Encoding.Default.
        /// </summary>
        protected Hashtable PopulateHashTable(string sFileName, ArrayList OldLTypes, out Encoding streamEncoding)
        {
            Hashtable returnHashTable = new Hashtable();

            streamEncoding = Encoding.Default;
            if (OldLTypes != null)
                OldLTypes.Clear();

            StreamReader sr;
            try
            {
                if (string.IsNullOrEmpty(sFileName))
                {
                    return returnHashTable;
                }
                else
                {
                    // Use Encoding.Default to make sure every possible file can be migrated.
                    sr = new StreamReader(sFileName, Encoding.Default);
                }
            }
            catch (Exception e)
            {
                this.LastErrorMessage = e.Message;
                return returnHashTable;
            }

            string strLine = "";
            string strValue = "";
            string lookAheadStrLine = "";
            try
            {
                strLine = sr.ReadLine();
            }
            catch (Exception e)
            {
                this.LastErrorMessage = e.Message;
                return returnHashTable;
            }
            while (strLine != null)
            {
                if (!strLine.StartsWith(";", StringComparison.Ordinal) && strLine.Length > 2 && strLine.TrimStart(' ').StartsWith("*", StringComparison.Ordinal))
                {
                    // The line right after a header is appended without the checks used for later
                    // lines; at end of file it is null and adds nothing to strValue.
                    lookAheadStrLine = sr.ReadLine();
                    strValue += lookAheadStrLine;

                    lookAheadStrLine = sr.ReadLine();
                    // The loop stops at the first line that fails a test, such as a blank line.
                    // That line is not consumed but becomes the next strLine, so a header directly
                    // after a definition is still recognised.
                    while ((lookAheadStrLine != null) && !lookAheadStrLine.StartsWith(";", StringComparison.Ordinal) && lookAheadStrLine.Length > 2 && !lookAheadStrLine.StartsWith("*", StringComparison.Ordinal))
                    {
                        strValue += "\r\n" + lookAheadStrLine;
                        lookAheadStrLine = sr.ReadLine();
                    }

                    try
                    {
                        // Add throws on a repeated name, and Substring throws when the header has
                        // no comma because IndexOf gives -1. Either way the catch keeps any
                        // earlier definition, leaves the header out of OldLTypes, records the
                        // message and carries on parsing.
                        returnHashTable.Add(strLine.Substring(0, strLine.IndexOf(",", StringComparison.Ordinal)).Trim(), strValue);
                        if (OldLTypes != null)
                            OldLTypes.Add(strLine);
                    }
                    catch (Exception e)
                    {
                        strLine = lookAheadStrLine;
                        strValue = "";
                        this.LastErrorMessage = e.Message;
                        continue;
                    }

                    strLine = lookAheadStrLine;
                    strValue = "";
                }
                else
                {
                    strLine = sr.ReadLine();
                }
            }

            // The reader checks for a byte order mark on first read, so this reports a marked
            // Unicode encoding when one is present and otherwise stays Encoding.Default.
            streamEncoding = sr.CurrentEncoding;
            sr.Close();

            return returnHashTable;
        }

        /// <summary>
        /// Returns false when it rewrote the destination and true when it left it alone. A rewrite
        /// happens only when the destination has no preamble and the source has one: for example,
        /// an unmarked destination paired with a UTF-8-with-BOM source becomes UTF-8 with BOM.
        /// destEncoding is updated by reference so the later append writes in the same encoding.
        /// </summary>
        protected bool MatchFileEncoding(Encoding srcEncoding, ref Encoding destEncoding, string destFileName)
        {
            if (destEncoding.GetPreamble().Length < 1 && srcEncoding.GetPreamble().Length != 0)
            {
                destEncoding = srcEncoding;
                ChangeFileEncoding(destFileName, destEncoding);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reads the whole file with Encoding.Default and writes it to a sibling ".migtemp" file in
        /// the new encoding with a trailing line break. It then copies the temp file over the
        /// original and deletes it. A failed read or write records the message and returns before
        /// the original is touched.
        /// </summary>
        private void ChangeFileEncoding(string destFileName, Encoding destEncoding)
        {
            StreamWriter desSw = null;
            string strDestContent = null;
            string tempFileName = destFileName + ".migtemp";

            try
            {
                strDestContent = File.ReadAllText(destFileName, Encoding.Default);
            }
            catch (Exception e)
            {
                this.LastErrorMessage = e.Message;
                return;
            }

            try
            {
                desSw = new StreamWriter(tempFileName, false, destEncoding);
                desSw.Write(strDestContent);
                desSw.WriteLine();
                desSw.Flush();
                desSw.Close();
                desSw = null;
            }
            catch (Exception e)
            {
                if (desSw != null)
                {
                    desSw.Close();
                }

                this.LastErrorMessage = e.Message;
                return;
            }

            try
            {
                File.Copy(tempFileName, destFileName, true);
                File.Delete(tempFileName);
            }
            catch (Exception e)
            {
                this.LastErrorMessage = e.Message;
            }
        }

        /// <summary>
        /// Appends each source entry, in source order, whose name is absent from the destination or
        /// whose definition differs, writing its header and definition lines, and returns those
        /// header lines. Definitions are compared with spaces removed, so ".5, -.25" matches
        /// ".5,-.25" but a tab difference does not. A differing entry is added after the existing
        /// one rather than replacing it. If the file can't be opened, the result is empty and
        /// LastErrorMessage is set.
        /// </summary>
        protected StringCollection CompareAndAppendNewValues(Hashtable OldHashTable,
                                                             Hashtable NewHashTable,
                                                             ArrayList OldLTypes,
                                                             string Newfilename,
                                                             Encoding destEncoding)
        {

            char[] charSeparators = new char[] { ' ' };

            //This stringCollection contains the Linetyes that got migrated
            StringCollection MigratedLinetypes = new StringCollection();

            StreamWriter AppEnd;
            try
            {
                AppEnd = new StreamWriter(Newfilename, true, destEncoding);
            }
            catch (Exception e)
            {
                this.LastErrorMessage = e.Message;
                return MigratedLinetypes;
            }

            foreach (string sourceLType in OldLTypes)
            {
                // Every header in OldLTypes was stored under this same key, so
                // OldHashTable[LTypeName] is never null here.
                string LTypeName = sourceLType.Substring(0, sourceLType.IndexOf(",", StringComparison.Ordinal)).Trim();
                if (NewHashTable.ContainsKey(LTypeName))
                {
                    StringBuilder NewDef = new StringBuilder();
                    StringBuilder OldDef = new StringBuilder();

                    string[] oldVal = OldHashTable[LTypeName].ToString().Split(charSeparators);
                    foreach (string val in oldVal)
                    {
                        OldDef.Append(val);
                    }
                    string[] newVal = NewHashTable[LTypeName].ToString().Split(charSeparators);
                    foreach (string val in newVal)
                    {
                        NewDef.Append(val);
                    }
                    if (!OldDef.ToString().Equals(NewDef.ToString()))
                    {
                        AppEnd.WriteLine(sourceLType);
                        AppEnd.WriteLine(OldHashTable[LTypeName].ToString());
                        MigratedLinetypes.Add(sourceLType);
                    }
                }
                else
                {
                    AppEnd.WriteLine(sourceLType);
                    AppEnd.WriteLine(OldHashTable[LTypeName].ToString());
                    MigratedLinetypes.Add(sourceLType);
                }
            }
            AppEnd.Flush();
            AppEnd.Close();
            return MigratedLinetypes;
        }

        /// <summary>
        /// Static method
        /// Copies all files with the specified extension from one folder to another
        /// Returns a string collection containing filenames copied
        /// </summary>
        /// <param name="fileExtension">File extensions</param>
        /// <param name="bRecursive">Should we copy seubdirectories?</param>
        /// <returns></returns>
        public static StringCollection CopyFilesToNewDir(string oldDir,
                                                         string newDir,
                                                         string fileExtension,
                                                         bool bRecursive)
        {
            DirectoryInfo dirInfo = new DirectoryInfo(oldDir);
            // fileExtension is used as a search pattern, such as "*.lin".
            FileInfo[] fileInfoArry = dirInfo.GetFiles(fileExtension);

            StringCollection CopiedFiles = new StringCollection();

            StringCollection internalFiles = new StringCollection();
            internalFiles.AddRange(new string[]{"aclt.",
                                                     "acltiso."});

            //If direcotory doesn't exists, create directory
            if (!Directory.Exists(newDir))
                Directory.CreateDirectory(newDir);

            //Copy files that do not exist
            foreach (FileInfo transFileInfo in fileInfoArry)
            {
                // Names are matched on the text up to and including the first dot, lowercased.
                // "ACLTISO.LIN" gives "acltiso." and is skipped, while "acltiso2.lin" gives
                // "acltiso2." and is copied; a name without a dot gives "" and is never excluded.
                string tmpFileNeme = transFileInfo.Name.Substring(0, transFileInfo.Name.IndexOf(".", StringComparison.Ordinal) + 1);
                // A file already present in the destination is neither overwritten nor reported.
                if (!File.Exists(newDir + "\\" + transFileInfo.Name) && !internalFiles.Contains(tmpFileNeme.ToLower()))
                {
                    transFileInfo.CopyTo(newDir + "\\" + transFileInfo.Name);
                    CopiedFiles.Add(transFileInfo.Name);
                }
            }

            //Check for subdirectories
            if (bRecursive)
            {
                // Each subfolder is copied into a same-named subfolder that the recursive call
                // creates. Returned entries are bare file names without the subfolder, so one name
                // can appear more than once.
                DirectoryInfo[] subhumanDirInfo = dirInfo.GetDirectories();
                foreach (DirectoryInfo transDir in subhumanDirInfo)
                {
                    StringCollection SubDirFiles = CopyFilesToNewDir(oldDir + "\\" + transDir.Name,
                                                                         newDir + "\\" + transDir.Name,
                                                                         fileExtension,
                                                                         true);
                    foreach (string sFile in SubDirFiles)
                        CopiedFiles.Add(sFile);
                }
            }
            return CopiedFiles;
        }
    }
}
