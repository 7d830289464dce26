/*
 * Tracks objects dropped by SQL statements passed through it, and answers later existence-check
 * queries for those objects with a count of zero. The constructor picks one dialect's set of
 * regular expressions. AnalyzeExecuteNonQuery is fed statements and records the names captured
 * from DROP CONSTRAINT, VIEW, PROCEDURE and FUNCTION. AnalyzeConnectionGetDataReader is fed SELECT
 * COUNT(*) queries and returns a reader yielding 0 when the queried name was recorded, otherwise
 * null. The four lists are the shared state, so a drop must be analyzed before the check that
 * should see it.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Linq;
using System.IO;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms
{
    internal class TextOutputUtility
    {
        /// <summary>
        /// Names captured from DROP statements, one list per object kind; they grow for the
        /// instance's lifetime and nothing here clears them. Names are compared case-sensitively
        /// when added, but case-insensitively when queried.
        /// </summary>
        private List<string> m_oListDropedConstraints = new List<string>();
        private List<string> m_oListDropedViews = new List<string>();
        private List<string> m_oListDropedProcedures = new List<string>();
        private List<string> m_oListDropedFunctions = new List<string>();

        #region drop statement regular expressions

        /// <summary>
        /// Every pattern is anchored at both ends and matched case-sensitively, so the whole
        /// statement must have exactly this shape with upper-case keywords. The MSSQL forms end at
        /// the name, while the Oracle and DB2 forms require a trailing semicolon: for MSSQL, 'DROP
        /// VIEW V_ORDERS;' fails because ';' is outside the name's character class. The name group
        /// allows letters, digits, dots and underscores, and it may be empty.
        /// </summary>
        private const string c_strDropConstraintSQL = @"^DROP\s+CONSTRAINT\s+([a-zA-Z\d\._]*)$";

        private const string c_strDropConstraintOracle = @"^DROP\s+CONSTRAINT\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropConstraintIbmDb2 = @"^DROP\s+CONSTRAINT\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropIndexSQL = @"^DROP\s+INDEX\s+([a-zA-Z\d\._]*)$";

        private const string c_strDropIndexOracle = @"^DROP\s+INDEX\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropIndexIbmDb2 = @"^DROP\s+INDEX\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropViewSQL = @"^DROP\s+VIEW\s+([a-zA-Z\d\._]*)$";

        private const string c_strDropViewOracle = @"^DROP\s+VIEW\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropViewIbmDb2 = @"^DROP\s+VIEW\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropProcedureSQL = @"^DROP\s+PROCEDURE\s+([a-zA-Z\d\._]*)$";

        private const string c_strDropProcedureOracle = @"^DROP\s+PROCEDURE\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropProcedureIbmDb2 = @"^DROP\s+PROCEDURE\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropFunctionSQL = @"^DROP\s+FUNCTION\s+([a-zA-Z\d\._]*)$";

        private const string c_strDropFunctionOracle = @"^DROP\s+FUNCTION\s+([a-zA-Z\d\._]*);$";

        private const string c_strDropFunctionIbmDb2 = @"^DROP\s+FUNCTION\s+([a-zA-Z\d\._]*);$";

        #endregion

        #region query object regular expressions

        /// <summary>
        /// The existence checks compare against N'...' literals. Only group 1, the object name, is
        /// looked up in the drop lists; the table name in the second group of the foreign-key forms
        /// does not affect the answer.
        /// </summary>
        private const string c_strCheckForeignKeySQL = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+INFORMATION_SCHEMA\.TABLE_CONSTRAINTS\s+WHERE\s+CONSTRAINT_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+TABLE_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+CONSTRAINT_TYPE\s*=\s*N'FOREIGN KEY'$";

        private const string c_strCheckForeignKeyOracle = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+USER_CONSTRAINTS\s+WHERE\s+CONSTRAINT_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+TABLE_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+CONSTRAINT_TYPE\s*=\s*N'R'$";

        private const string c_strCheckForeignKeyIbmDb2 = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+SYSCAT\.REFERENCES\s+WHERE\s+TABSCHEMA\s*=\s*CURRENT_SCHEMA\s+AND\s+CONSTNAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+TABNAME\s*=\s*N'([a-zA-Z\d\._]*)'$";

        private const string c_strCheckViewSQL = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+INFORMATION_SCHEMA\.TABLES\s+WHERE\s+TABLE_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+TABLE_TYPE\s*=\s*N'VIEW'$";

        private const string c_strCheckViewOracle = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+USER_VIEWS\s+WHERE\s+VIEW_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s*$";

        private const string c_strCheckViewIbmDb2 = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+SYSCAT\.VIEWS\s+WHERE\s+VIEWSCHEMA\s*=\s*CURRENT_SCHEMA\s+AND\s+VIEWNAME\s*=\s*N'([a-zA-Z\d\._]*)'\s*$";

        private const string c_strCheckProcedureSQL = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+INFORMATION_SCHEMA\.ROUTINES\s+WHERE\s+ROUTINE_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+ROUTINE_TYPE\s*=\s*N'PROCEDURE'$";

        private const string c_strCheckProcedureOracle = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+USER_PROCEDURES\s+WHERE\s+OBJECT_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s*$";

        private const string c_strCheckProcedureIbmDb2 = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+SYSCAT\.PROCEDURES\s+WHERE\s+PROCSCHEMA\s*=\s*CURRENT_SCHEMA\s+AND\s+PROCNAME\s*=\s*N'([a-zA-Z\d\._]*)'\s*$";

        private const string c_strCheckFunctionSQL = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+INFORMATION_SCHEMA\.ROUTINES\s+WHERE\s+ROUTINE_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+ROUTINE_TYPE\s*=\s*N'FUNCTION'$";

        /// <summary>
        /// Identical to the Oracle procedure check, so one query text matches both.
        /// AnalyzeConnectionGetDataReader then consults the dropped-procedure list first and the
        /// dropped-function list second.
        /// </summary>
        private const string c_strCheckFunctionOracle = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+USER_PROCEDURES\s+WHERE\s+OBJECT_NAME\s*=\s*N'([a-zA-Z\d\._]*)'\s*$";

        private const string c_strCheckFunctionIbmDb2 = @"^SELECT\s+COUNT\(\*\)\s+FROM\s+SYSCAT\.ROUTINES\s+WHERE\s+ROUTINENAME\s*=\s*N'([a-zA-Z\d\._]*)'\s+AND\s+ROUTINETYPE\s*=\s*N'F'\s+AND\s+ROUTINESCHEMA\s*=\s*CURRENT_SCHEMA\s*$";
        #endregion

        /// <summary>
        /// The active patterns for the chosen dialect, assigned once by the constructor.
        /// </summary>
        private string m_strDropConstraint;
        private string m_strDropView;
        private string m_strDropProcedure;
        private string m_strDropFunction;

        private string m_strCheckForeignKey;
        private string m_strCheckView;
        private string m_strCheckProcedure;
        private string m_strCheckFunction;

        public enum DBMS { MSSQL, ORACLE, IBMDB2 };

        /// <summary>
        /// Only the three listed values assign the patterns; any other value leaves them null, and
        /// the later Regex calls then throw ArgumentNullException.
        /// </summary>
        public TextOutputUtility(DBMS eDbms)
        {
            switch (eDbms)
            {
                case DBMS.MSSQL:
                    {
                        m_strDropConstraint = c_strDropConstraintSQL;
                        m_strDropView = c_strDropViewSQL;
                        m_strDropProcedure = c_strDropProcedureSQL;
                        m_strDropFunction = c_strDropFunctionSQL;
                        m_strCheckForeignKey = c_strCheckForeignKeySQL;
                        m_strCheckView = c_strCheckViewSQL;
                        m_strCheckProcedure = c_strCheckProcedureSQL;
                        m_strCheckFunction = c_strCheckFunctionSQL;
                    }
                    break;

                case DBMS.ORACLE:
                    {
                        m_strDropConstraint = c_strDropConstraintOracle;
                        m_strDropView = c_strDropViewOracle;
                        m_strDropProcedure = c_strDropProcedureOracle;
                        m_strDropFunction = c_strDropFunctionOracle;
                        m_strCheckForeignKey = c_strCheckForeignKeyOracle;
                        m_strCheckView = c_strCheckViewOracle;
                        m_strCheckProcedure = c_strCheckProcedureOracle;
                        m_strCheckFunction = c_strCheckFunctionOracle;
                    }
                    break;

                case DBMS.IBMDB2:
                    {
                        m_strDropConstraint = c_strDropConstraintIbmDb2;
                        m_strDropView = c_strDropViewIbmDb2;
                        m_strDropProcedure = c_strDropProcedureIbmDb2;
                        m_strDropFunction = c_strDropFunctionIbmDb2;
                        m_strCheckForeignKey = c_strCheckForeignKeyIbmDb2;
                        m_strCheckView = c_strCheckViewIbmDb2;
                        m_strCheckProcedure = c_strCheckProcedureIbmDb2;
                        m_strCheckFunction = c_strCheckFunctionIbmDb2;
                    }
                    break;
            }
        }

        public static string TextOutputFile
        {
            get
            {
                // Shared by all instances: a fixed file name under the current user's temp
                // directory, recomputed on every read.
                return Path.Combine(Path.GetTempPath(), "PatchDB.sql");
            }
        }

        public static int BinaryServicePackNum{get;set;}

        private bool MatchRegex(string strSQL, string strPallete, int nGroup, out string strValue)
        {
            // The match count is compared with nGroup. With the value 1 that every caller here
            // passes, any single match succeeds, and group 1 of the first match is returned. On
            // failure, strValue is set to an empty string.
            MatchCollection oMatches = Regex.Matches(strSQL, strPallete);
            if (oMatches.Count >= nGroup)
            {
                strValue = oMatches[0].Groups[nGroup].Value;
                return true;
            }

            strValue = "";
            return false;
        }

        /// <summary>
        /// Tries the four drop patterns in order and stops at the first match. A newly seen name is
        /// recorded and gives true; a repeat of the same name for the same kind gives false; a
        /// statement matching no pattern gives true. For example, with ORACLE, 'DROP VIEW
        /// V_ORDERS;' records V_ORDERS and returns true, and sending it again returns false.
        /// </summary>
        public bool AnalyzeExecuteNonQuery(string strSQL)
        {
            string strVal;
            if (MatchRegex(strSQL, m_strDropConstraint, 1, out strVal))
            {
                if (!m_oListDropedConstraints.Contains(strVal))
                {
                    m_oListDropedConstraints.Add(strVal);
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (MatchRegex(strSQL, m_strDropView, 1, out strVal))
            {
                if (!m_oListDropedViews.Contains(strVal))
                {
                    m_oListDropedViews.Add(strVal);
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (MatchRegex(strSQL, m_strDropProcedure, 1, out strVal))
            {
                if (!m_oListDropedProcedures.Contains(strVal))
                {
                    m_oListDropedProcedures.Add(strVal);
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (MatchRegex(strSQL, m_strDropFunction, 1, out strVal))
            {
                if (!m_oListDropedFunctions.Contains(strVal))
                {
                    m_oListDropedFunctions.Add(strVal);
                    return true;
                }
                else
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns a reader yielding 0 only when a check query names an object recorded as dropped,
        /// ignoring case. For example, with ORACLE, after 'DROP VIEW V_ORDERS;' the query SELECT
        /// COUNT(*) FROM USER_VIEWS WHERE VIEW_NAME = N'v_orders' matches the view check and finds
        /// V_ORDERS, so the caller reads a count of 0. Unmatched queries and names never dropped
        /// give null.
        /// </summary>
        public IDorvolinDataReader AnalyzeConnectionGetDataReader(string strSQL)
        {
            string strVal;
            if (MatchRegex(strSQL, m_strCheckForeignKey, 1, out strVal)
                && m_oListDropedConstraints.Contains(strVal, StringComparer.OrdinalIgnoreCase))
            {
                return new TextOutputDataReader(0);
            }

            // Each check is independent: a query that matches a pattern but whose name is not in
            // that list falls through to the next pattern rather than returning.
            if (MatchRegex(strSQL, m_strCheckView, 1, out strVal)
                && m_oListDropedViews.Contains(strVal, StringComparer.OrdinalIgnoreCase))
            {
                return new TextOutputDataReader(0);
            }

            if (MatchRegex(strSQL, m_strCheckProcedure, 1, out strVal)
                && m_oListDropedProcedures.Contains(strVal, StringComparer.OrdinalIgnoreCase))
            {
                return new TextOutputDataReader(0);
            }

            if (MatchRegex(strSQL, m_strCheckFunction, 1, out strVal)
                && m_oListDropedFunctions.Contains(strVal, StringComparer.OrdinalIgnoreCase))
            {
                return new TextOutputDataReader(0);
            }

            return null;
        }
    }
}
