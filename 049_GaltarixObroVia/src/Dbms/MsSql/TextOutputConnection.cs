/*
 * Writes non-query SQL to a script file instead of running it, so the changes can be run later in
 * SQLCMD mode. Each constructor writes a script header only when the file does not exist yet, so a
 * later connection appends to the same script. ExecuteNonQuery appends each statement the
 * TextOutputUtility accepts, followed by GO. ConnectionGetDataReader lets the utility answer a
 * query first and otherwise reads through the base connection.
 */
using Galtarix.IObroVia;
using Galtarix.ObroVia;
using Galtarix.ObroVia.Dbms.MsSql;
using System.IO;
using System.Security;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    internal class TextOutputConnection : Connection
    {
        /// <summary>
        /// The field initializers set m_oUtility and the default file path before this body runs,
        /// and the argument then replaces the path.
        /// </summary>
        public TextOutputConnection(int nCommandTimeout, string strTextOutputFile) : base(nCommandTimeout)
        {
            this.m_strTextOutputFile = strTextOutputFile;

            if (File.Exists(strTextOutputFile) == false)
            {
                // Append mode creates the file here, so the header is written only once per file.
                using (StreamWriter writer = new StreamWriter(strTextOutputFile, true))
                {
                    // add sql script header to make the SQL file run in the SQL Server Management Studio with SQLCMD mode
                    writer.WriteLine(":ON ERROR EXIT");
                    writer.WriteLine("------------------------------------------------------------------------");
                    writer.WriteLine("--");
                    writer.WriteLine("-- This file is generated to be run in the Microsoft SQL Server Management Studio with the SQLCMD mode enabled.");
                    writer.WriteLine("-- If the SQLCMD mode is disabled, the generated commands will not be executed within a transaction as expected.");
                    writer.WriteLine("--");
                    writer.WriteLine("------------------------------------------------------------------------\n");
                    writer.WriteLine(":setvar SQLCMDMODE \"TRUE\"");
                    writer.WriteLine("GO");
                    // Outside SQLCMD mode, $(SQLCMDMODE) is not substituted, so both sides equal
                    // the same literal text. The severity 20 RAISERROR WITH LOG then ends the
                    // connection before any later batch runs.
                    writer.WriteLine("IF ('$(SQLCMDMODE)' = '$' + '(SQLCMDMODE)')");
                    writer.WriteLine("\tRAISERROR ('This script must be run in SQLCMD mode.', 20, 1) WITH LOG");
                    writer.WriteLine("GO");
                    // Name comes from the base connection, so the base constructor must already
                    // have set it; the script switches to that database before any generated
                    // statement.
                    writer.WriteLine("USE " + Name);
                    writer.WriteLine("GO");
                    writer.Flush();
                }
            }
        }

        /// <summary>
        /// Same header logic as the other constructor, with the connection string and credentials
        /// passed to the base.
        /// </summary>
        public TextOutputConnection(string strConnectionString, string strUserID, SecureString oPassword, int nCommandTimeout, string strTextOutputFile)
            : base(strConnectionString, strUserID, oPassword, nCommandTimeout)
        {
            this.m_strTextOutputFile = strTextOutputFile;

            if (File.Exists(strTextOutputFile) == false)
            {
                using (StreamWriter writer = new StreamWriter(strTextOutputFile, true))
                {
                    // add sql script header to make the SQL file run in the SQL Server Management Studio with SQLCMD mode
                    writer.WriteLine(":ON ERROR EXIT");
                    writer.WriteLine("------------------------------------------------------------------------");
                    writer.WriteLine("--");
                    writer.WriteLine("-- This file is generated to be run in the Microsoft SQL Server Management Studio with the SQLCMD mode enabled.");
                    writer.WriteLine("-- If the SQLCMD mode is disabled, the generated commands will not be executed within a transaction as expected.");
                    writer.WriteLine("--");
                    writer.WriteLine("------------------------------------------------------------------------\n");
                    writer.WriteLine(":setvar SQLCMDMODE \"TRUE\"");
                    writer.WriteLine("GO");
                    writer.WriteLine("IF ('$(SQLCMDMODE)' = '$' + '(SQLCMDMODE)')");
                    writer.WriteLine("\tRAISERROR ('This script must be run in SQLCMD mode.', 20, 1) WITH LOG");
                    writer.WriteLine("GO");
                    writer.WriteLine("USE " + Name);
                    writer.WriteLine("GO");
                    writer.Flush();
                }
            }
        }

        protected override int ExecuteNonQuery(string strSQL)
        {
            // no execution instead write statement to the text file
            int nResult = 0;
            strSQL = strSQL.Trim();
            // Statements the utility rejects, and any statement containing that EXECUTE AS USER
            // clause, are not written.
            if (this.m_oUtility.AnalyzeExecuteNonQuery(strSQL) && !strSQL.Contains("EXECUTE AS USER='KCSystemDbUser'"))
            {
                // The file is opened and closed for each statement, so statements land in the
                // script in call order.
                using (StreamWriter writer = new StreamWriter(this.m_strTextOutputFile, true))
                {
                    writer.WriteLine(strSQL);
                    // GO closes each statement's batch in the script.
                    writer.WriteLine("GO");
                    writer.Flush();
                }
            }

            // Always returns 0, whether the statement was written or skipped, because nothing is
            // executed.
            return nResult;
        }

        public override IDorvolinDataReader ConnectionGetDataReader(string strSQL)
        {
            strSQL = strSQL.Trim();
            // A non-null reader from the utility is returned without querying the database;
            // otherwise the query runs on the real connection.
            IDorvolinDataReader oReader = this.m_oUtility.AnalyzeConnectionGetDataReader(strSQL);
            if (oReader != null)
            {
                return oReader;
            }

            return base.ConnectionGetDataReader(strSQL);
        }

        private TextOutputUtility m_oUtility = new TextOutputUtility(TextOutputUtility.DBMS.MSSQL);
        /// <summary>
        /// Default path, overwritten by both constructors.
        /// </summary>
        private string m_strTextOutputFile = TextOutputUtility.TextOutputFile;
    }
}
