// Stands in for Oracle.DataAccess.Client.OracleConnection (ODP.NET): "Data Source" names the database, the
// SQLite file <Data Source>.mdf of the stand-in data folder; the login is not checked. The data dictionary
// views that the schema dump reads are read from SQLite's own.
using System;
using System.Data;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;
using SqliteClient;

namespace Oracle.DataAccess.Client
{
    /// <summary>
    /// Rewrites Oracle-only SQL before SQLite runs it, and reports SQLite failures as
    /// OracleException with an ORA number.
    /// </summary>
    public class OracleConnection : ClientConnection
    {
        protected override string DatabaseKey
        {
            get { return "Data Source"; }
        }

        /// <summary>The data dictionary views of the user's schema that the schema dump reads.</summary>
        protected override string[] CatalogViews
        {
            get
            {
                return new[]
                {
                    "user_tables AS SELECT 'USERS' tablespace_name, name table_name FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name <> '__procedures'",
                    "user_views AS SELECT name view_name FROM main.sqlite_master WHERE type = 'view'",
                    "user_tab_columns AS SELECT t.table_name, c.name column_name, c.dflt_value data_default, CASE c.\"notnull\" WHEN 1 THEN 'N' ELSE 'Y' END nullable, c.type data_type, NULL data_length, NULL data_scale, NULL data_precision FROM user_tables t, pragma_table_info(t.table_name) c",
                    "user_constraints AS SELECT 'PK_' || t.table_name constraint_name, t.table_name, 'P' constraint_type, 'ENABLED' status, NULL r_constraint_name, NULL delete_rule FROM user_tables t WHERE EXISTS (SELECT 1 FROM pragma_table_info(t.table_name) WHERE pk > 0)",
                    "user_cons_columns AS SELECT 'PK_' || t.table_name constraint_name, t.table_name, c.name column_name, c.pk position FROM user_tables t, pragma_table_info(t.table_name) c WHERE c.pk > 0",
                    "user_indexes AS SELECT i.name index_name, t.table_name, 'NORMAL' index_type, CASE i.\"unique\" WHEN 1 THEN 'UNIQUE' ELSE 'NONUNIQUE' END uniqueness, 0 clustering_factor, 10 pct_free FROM user_tables t, pragma_index_list(t.table_name) i",
                    "user_ind_columns AS SELECT i.index_name, c.name column_name, c.seqno + 1 column_position FROM user_indexes i, pragma_index_info(i.index_name) c",
                    "user_procedures AS SELECT name object_name FROM main.__procedures",
                    "user_arguments AS SELECT routine_name object_name, parm_name argument_name, ordinal position, CASE parm_mode WHEN 'INOUT' THEN 'IN/OUT' ELSE parm_mode END in_out, type_name data_type FROM procedure_parameters",
                };
            }
        }

        /// <summary>SYS_CONTEXT('USERENV','CURRENT_USER'), TRUNC(SYSDATE), NVL and DECODE(x, a, b, c) in SQLite's words.</summary>
        protected override string RewriteStatement(string strSql)
        {
            strSql = Regex.Replace(base.RewriteStatement(strSql), @"SYS_CONTEXT\('USERENV',\s*'CURRENT_USER'\)", SchemaName("User Id"), RegexOptions.IgnoreCase);
            strSql = Regex.Replace(strSql, @"TRUNC\(SYSDATE\)", "date('now')", RegexOptions.IgnoreCase);
            strSql = Regex.Replace(strSql, @"\bNVL\(", "IFNULL(", RegexOptions.IgnoreCase);
            // Only a four-argument DECODE whose arguments hold no comma or parenthesis is
            // rewritten: DECODE(t.x, 1, 'a', 'b') becomes CASE WHEN t.x = 1 THEN 'a' ELSE 'b' END;
            // other forms reach SQLite unchanged.
            return Regex.Replace(strSql, @"\bDECODE\(([\w.]+),\s*([^,()]+),\s*([^,()]+),\s*([^,()]+)\)", "CASE WHEN $1 = $2 THEN $3 ELSE $4 END", RegexOptions.IgnoreCase);
        }

        public override IDbCommand CreateCommand()
        {
            return new OracleCommand(this);
        }

        /// <summary>ORA-12514: the listener does not know the service.</summary>
        protected override Exception DatabaseNotFound(string strDatabase)
        {
            return new OracleException(12514, "ORA-12514: TNS:listener does not currently know of service requested in connect descriptor (" + strDatabase + ")");
        }

        /// <summary>ORA-00001 for a unique key, ORA-00942 for a missing table, ORA-00900 for bad SQL.</summary>
        protected override Exception TranslateError(SqliteException oException)
        {
            string strMessage = oException.Message;
            // A message matching none of the three tests keeps 604. The number is padded to five
            // digits, so 942 reads ORA-00942.
            int nNumber = 604;
            if (strMessage.IndexOf("UNIQUE", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 1;
            }
            else if (strMessage.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 942;
            }
            else if (strMessage.IndexOf("syntax error", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                nNumber = 900;
            }
            return new OracleException(nNumber, string.Format("ORA-{0:00000}: {1}", nNumber, strMessage));
        }
    }
}
