using System;
using System.Collections.Specialized;
using System.IO;
using System.Text;


namespace Autodesk.AutoCAD.CustomMigrator
{

    #region ------------ PGPFileMigrator ----------- 

    public class PGPFileMigrator : FileMigrator
    {
        /// <summary>
        /// Merges aliases from the source PGP into the destination file in place and returns the
        /// aliases whose commands differ.
        /// </summary>
        public override StringCollection MigrateFile(string srcPgpFile, string destPgpFile)
        {
            System.Text.Encoding srcFileEncoding;
            NameValueCollection srcList = PopulateNameValueCollection(srcPgpFile, out srcFileEncoding);

            System.Text.Encoding destFileEncoding;
            NameValueCollection destList = PopulateNameValueCollection(destPgpFile, out destFileEncoding);

            // Resulting file must maintain old file encoding.
            MatchFileEncoding(srcFileEncoding, ref destFileEncoding, destPgpFile);
            
            // Merge (add) the two in the new file
            return CompareAndAppendNewValues(srcList, destList, destPgpFile, destFileEncoding);

        }

        private StringCollection CompareAndAppendNewValues(NameValueCollection oldList, NameValueCollection newList, string newFileName, Encoding encoding)
        {
            char[] pgpDelim = new char[] { ',' };

            string currString;
            string lastLineStr = "";
            string oldCmdMappedTo = "";
            string newCmdMappedTo = "";
            string oldCmd = "";
            string newCmd = "";

            StringCollection conflictingVal = new StringCollection();

            // Obtain the last line in the destination pgp file
            StreamReader destFileStreamReader = new StreamReader(newFileName, true);
            // Only the last line matters: if it is not empty, a newline is written first so the
            // appended aliases do not join onto it.
            while( (currString = destFileStreamReader.ReadLine()) != null )
                lastLineStr = currString;
            destFileStreamReader.Close();

            StreamWriter destFileStreamWriter = new StreamWriter(newFileName, true, encoding);
            if (lastLineStr.Length > 0)
                destFileStreamWriter.WriteLine(); // To append a new settings section

            foreach (string setting in oldList.AllKeys)
            {
                // for a new setting in the new file, begin a new settings section
                // otherwise, compare the entries being added to existing entries
                if ((newList[setting] == null) ||
                    ((newList[setting] != null) && (!oldList[setting].Equals(newList[setting])))
                    )
                {
                    currString = oldList[setting] ?? "";

                    // The source file contains lines that end with comments.
                    // Extract the command portion out of the line.
                    foreach (string i in currString.Split(pgpDelim))
                        oldCmd = i ?? "";

                    oldCmdMappedTo = oldCmd ?? "";

                    currString = newList[setting] ?? "";
                    // The dest file might have alias+comment ie: sc,   *MOVE or sc,    move
                    foreach (string i in currString.Split(pgpDelim))
                    {
                        string x = i ?? "";
                        newCmd = x;
                    }
                    newCmdMappedTo = newCmd ?? "";

                    // Only if the commands are different for the same alias, get them to the new file
                    if (!oldCmdMappedTo.Equals(newCmdMappedTo))
                    {
                        conflictingVal.Add(setting);

                        destFileStreamWriter.Write(setting);
                        // Appended entries use the source command, so where both files define an
                        // alias, the file ends up with two lines for it.
                        destFileStreamWriter.WriteLine(",      " + oldCmdMappedTo);
                    }

                }
            }

            destFileStreamWriter.Flush();
            destFileStreamWriter.Close();

            return conflictingVal;
        }

        private NameValueCollection PopulateNameValueCollection(string Filename, out System.Text.Encoding streamEncoding)
        {
            NameValueCollection nameValueCollection = new NameValueCollection();

            // Default incase we start failing
            streamEncoding = System.Text.Encoding.Default;

            StreamReader fileStreamReader;
            try
            {
                fileStreamReader = new StreamReader(Filename, System.Text.Encoding.Default);
            }
            catch
            {
                return nameValueCollection;
            }

            char[] pgpDelim = new char[] { ',' };
            string currString;
            string alias = "";
            string command = "";
            int line;
            int prop_count = 0;

            while( (currString = fileStreamReader.ReadLine()) != null )
            {
                currString = currString.Trim();

                // do not capture comments and blank lines in the PGP file
                // comment character is ';'
                if (!currString.StartsWith(";", StringComparison.Ordinal) && (currString.Length > 2))
                {
                    prop_count = 0;
                    line = 0;
                    foreach (string i in currString.Split(pgpDelim))
                    {
                        // We only need first two columns for migration
                        if (i == null)
                            break;

                        // Remove preceding whitespace if any
                        string j = i.Trim();

                        if ((j != null && j.Length > 0) && (!j.Equals(",")))
                        {
                            prop_count++;

                            // Only lines whose second field starts with '*' are kept; any third
                            // field stops parsing. For example "C, *CIRCLE" yields C → *CIRCLE.
                            if (prop_count == 1)
                      	        alias = j;
                            else if ((prop_count == 2) && (j.StartsWith("*", StringComparison.Ordinal)))
                            {
                                command = j;
                                line = 1;
                            }
                            else
                                break;
                        }
                    }

                    // Assign names in the collection
                    if ((prop_count == 2) && (line == 1))
                    {
                        // NameValueCollection.Add joins duplicate aliases into a single
                        // comma-separated value.
                        nameValueCollection.Add(alias, command);
                    }
                }
            }

            // If pgp file is empty preserve its default encoding of UTF-8.
            streamEncoding = fileStreamReader.CurrentEncoding;
            fileStreamReader.Close();

            return nameValueCollection;
        }

    }

    #endregion ------------ PGPFileMigrator -----------
}
