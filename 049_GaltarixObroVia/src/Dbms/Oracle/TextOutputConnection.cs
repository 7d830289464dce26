using Galtarix.IObroVia;
using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;

namespace Galtarix.ObroVia.Dbms.Oracle
{
    class TextOutputConnection : Galtarix.ObroVia.Dbms.Oracle.Connection
    {
        private TextOutputUtility m_oUtility = new TextOutputUtility(TextOutputUtility.DBMS.ORACLE);
        private String m_strTextOutputFile = TextOutputUtility.TextOutputFile;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="strConnectionString">Connection string</param>
        /// <param name="nCommandTimeout">Number of seconds to set as the CommandTimeout property
        /// of the IDbCommand object associated with this connection. If this value is zero, the
        /// default timeout will be used.</param>
        /// <param name="strTextOutputFile">Text output file</param>
        public TextOutputConnection(String strConnectionString, Int32 nCommandTimeout, String strTextOutputFile) : base(strConnectionString, nCommandTimeout)
        {
            m_strTextOutputFile = strTextOutputFile;

            // The header is written only when the file does not exist yet. Later connections
            // append to the same script, which is guarded by the service pack check.
            if (File.Exists(strTextOutputFile) == false)
            {
                using (StreamWriter sw = new StreamWriter(strTextOutputFile, true))
                {
                    sw.WriteLine("------------------------------------------------------------------------");
                    sw.WriteLine("--");
                    sw.WriteLine("-- This file is generated to be run in the SQL Developer utility.");
                    sw.WriteLine("--");
                    sw.WriteLine("------------------------------------------------------------------------\n");
                    // With this setting, the script stops and rolls back on the first error.
                    // Raising ex_already_upgraded makes a rerun against an upgraded database exit
                    // before any change.
                    sw.WriteLine("WHENEVER SQLERROR EXIT ROLLBACK;");
                    sw.WriteLine("/");
                    sw.WriteLine("DECLARE ");
                    sw.WriteLine("\tlServicePackNum NUMBER(10);");
                    sw.WriteLine("\tex_already_upgraded EXCEPTION;");
                    sw.WriteLine("BEGIN");
                    sw.WriteLine("\tSELECT ServicePackNum INTO lServicePackNum FROM DatabaseVars WHERE ROWNUM=1;");
                    sw.WriteLine("\tIF lServicePackNum >= {0} THEN", TextOutputUtility.BinaryServicePackNum);
                    sw.WriteLine("\t\tRAISE ex_already_upgraded;");
                    sw.WriteLine("\tEND IF;");
                    sw.WriteLine("END;");
                    sw.WriteLine("/");
                    sw.Flush();
                }
            }
        }

        public override void Close()
        {
            // The COMMIT is appended on every Close. A file shared by several connections
            // therefore holds several commits.
            using (System.IO.StreamWriter sw = new System.IO.StreamWriter(m_strTextOutputFile, true))
            {
                sw.WriteLine("COMMIT;");
                sw.WriteLine("/");
                sw.Flush();
            }

            base.Close();
        }

        /// <summary>
        /// Execute non query
        /// </summary>
        /// <param name="strSQL"></param>
        /// <returns></returns>
        protected override int ExecuteNonQuery(String strSQL)
        {
            int nRet = 0;
            
            // ALTER SESSION statements run against the live database as well as possibly being
            // written, because later steps depend on the session state.
            if (strSQL.StartsWith("ALTER SESSION"))
            {
                nRet = base.ExecuteNonQuery(strSQL);    // Need to run this to areas of SchemaCreator
            }

            if (m_oUtility.AnalyzeExecuteNonQuery(strSQL))
            {
                // Strings that are process by AnalyzeExecuteNonQuery are valid to be added to the text output.
                using (StreamWriter sw = new StreamWriter(m_strTextOutputFile, true))
                {
                    // A missing semicolon is added so each statement ends properly before its "/"
                    // terminator.
                    if (!strSQL.EndsWith(";"))
                    {
                        strSQL += ";";
                    }

                    sw.WriteLine(strSQL);
                    sw.WriteLine("/");
                    sw.Flush();
                }
            }

            return nRet;

        }

        /// <summary>
        /// Get a data reader
        /// </summary>
        /// <param name="strSQL"></param>
        /// <returns></returns>
        public override IDorvolinDataReader ConnectionGetDataReader(string strSQL)
        {
            // A non-null reader from the utility replaces the database query. Otherwise the real
            // database is read.
            IDorvolinDataReader oDataReader = m_oUtility.AnalyzeConnectionGetDataReader(strSQL);

            if (oDataReader != null)
            {
                return oDataReader;
            }

            return base.ConnectionGetDataReader(strSQL);
        }

        /// <summary>
        /// Execute a stored procedure
        /// </summary>
        /// <param name="strSQL"></param>
        /// <param name="oParameterList"></param>
        /// <param name="bWantReturn"></param>
        /// <returns></returns>
        public override int ConnectionExecuteStoredProcedure(String strSQL, IDorvolinParameterList oParameterList, bool bWantReturn)
        {
            for (Int32 i = 0; i < oParameterList.Count; i++)
            {
                // Parameter names are replaced only where no word character follows, so a name that
                // is a prefix of another, such as :p1 and :p10, leaves the longer one intact. A null
                // Value throws here.
                strSQL = Regex.Replace(strSQL, Regex.Escape(oParameterList[i].Name) + @"(?!\w)", oParameterList[i].Value.ToString().Replace("$", "$$"));
            }

            // Strings that are process by ConnectionExecuteStoredProcedure are valid to be added to the text output.
            using (StreamWriter sw = new StreamWriter(m_strTextOutputFile, true))
            {
                if (!strSQL.EndsWith(";"))
                {
                    strSQL += ";";
                }

                sw.WriteLine(strSQL);
                sw.WriteLine("/");
                sw.Flush();
            }

            // The procedure is only written to the script and never run, so 0 is always returned
            // and no output parameters are filled.
            return 0;

        }

    }
}
