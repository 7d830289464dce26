/*
 * Turns a DB2 connection into a script writer: statements that the text output utility accepts are
 * appended to a file, each followed by a '/' line, and none is sent to the database. The
 * constructor writes a header only when the file does not exist yet. Data reads go to the utility
 * first and fall back to the real connection when it returns null. The file is reopened in append
 * mode for each statement, so no handle is held between calls.
 */
using System;
using System.IO;

using Galtarix.RENLETEC.Xml;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
    /// <summary>
    /// Db2 Text output connection
    /// </summary>
    //============================================================================
    internal class TextOutputConnection : Connection
    {
        /// <summary>
        /// Decides for each statement whether it is written out, and may answer queries itself.
        /// </summary>
        private TextOutputUtility m_oUtility = new TextOutputUtility(TextOutputUtility.DBMS.IBMDB2);
        
        /// <summary>
        /// Default file name; the constructor replaces it with its argument.
        /// </summary>
        private string m_strTextOutputFile = Galtarix.ObroVia.Dbms.TextOutputUtility.TextOutputFile;
        
        //------------------------------------------------------------------------
        // constructor for tools built based on connection pool software
		public TextOutputConnection(string strConnectionString, int nCommandTimeout, string strTextOutputFile)
            : base(strConnectionString, nCommandTimeout)
        {
            m_strTextOutputFile = strTextOutputFile;

            // create txt output file if not existing
            if (!File.Exists(strTextOutputFile))
            {
                using (StreamWriter sw = new StreamWriter(strTextOutputFile, true))
                {
                    // This directive sets '/' as the statement terminator, matching the '/' line
                    // written after each statement.
                    sw.WriteLine("--#SET TERMINATOR /");
                    sw.WriteLine("------------------------------------------------------------------------");
                    sw.WriteLine("--");
                    sw.WriteLine("-- This file is generated to be run in the IBM DATA STUDIO utility.");
                    sw.WriteLine("-- You will have to select the '/' for statement terminator and configure the script");
                    sw.WriteLine("-- for running in mode 'Commit at completion of script' on success and 'Stop and Roll Back' on error.");
                    sw.WriteLine("-- If not, the generated commands will not be executed within a transaction as expected.");
                    sw.WriteLine("--");
                    sw.WriteLine("------------------------------------------------------------------------\n");
                    sw.WriteLine("/");
                    sw.Flush();
                }
            }
        }

        /// <summary>
        /// Executes the given non-query statement if conditions fulfilled.
        /// </summary>
        /// <param name="strSQL">Statement to execute.</param>
        /// <returns>Number of affected rows.</returns>
        //--------------------------------------------------------------------
        protected override int ExecuteNonQuery(string strSQL)
        {
            // Trimming first lets the trailing-semicolon check see the real last character.
            strSQL = strSQL.Trim();
            if (m_oUtility.AnalyzeExecuteNonQuery(strSQL))
            {
                using (StreamWriter sw = new StreamWriter(m_strTextOutputFile, true))
                {
					if (strSQL.EndsWith(";"))
					{
						// Only one trailing semicolon is removed, since '/' ends each statement;
						// for example, 'DROP TABLE X;' becomes 'DROP TABLE X'.
						strSQL = strSQL.Substring (0, strSQL.Length - 1);
					}
					sw.WriteLine(strSQL);
					sw.WriteLine("/");
                    sw.Flush();
                }
            }
            // Always reports zero affected rows, whether or not the statement was written, because
            // nothing runs against the database.
            return 0;
        }

		public override Galtarix.IObroVia.IDorvolinDataReader ConnectionGetDataReader (string strSQL)
        {
            strSQL = strSQL.Trim();

            Galtarix.IObroVia.IDorvolinDataReader oDataReader;
            // A non-null reader from the utility answers the query without touching the database.
            oDataReader = m_oUtility.AnalyzeConnectionGetDataReader(strSQL);
            if (oDataReader != null)
            {
                return oDataReader;
            }
            else
            {
                return base.ConnectionGetDataReader(strSQL);
            }
        }
    }
}
