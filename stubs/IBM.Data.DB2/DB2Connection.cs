// Stands in for IBM.Data.DB2.DB2Connection (the DB2 .NET client): "Database" names the database, the
// SQLite file <Database>.mdf of the stand-in data folder; server and login are not checked. The catalog views
// that the schema dump reads are read from SQLite's own.
using System;
using System.Data;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;
using SqliteClient;

namespace IBM.Data.DB2
{
    public class DB2Connection : ClientConnection
    {
        protected override string DatabaseKey
        {
            get { return "Database"; }
        }

        /// <summary>The catalog views (SYSIBM.x and SYSCAT.x as SYSIBM_x, SYSCAT_x) that the schema dump reads.</summary>
        protected override string[] CatalogViews
        {
            get
            {
                string strSchema = SchemaName("UID");
                return new[]
                {
                    "sysibm_tables AS SELECT 'CAPTURE' table_catalog, " + strSchema + " table_schema, name table_name, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END table_type FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND name <> '__procedures'",
                    "syscat_tables AS SELECT table_schema tabSchema, table_name tabName, NULL create_time FROM sysibm_tables",
                    "sysibm_columns AS SELECT t.table_catalog, t.table_schema, t.table_name, c.name column_name, c.dflt_value column_default, CASE c.\"notnull\" WHEN 1 THEN 'NO' ELSE 'YES' END is_nullable, c.type data_type, NULL character_maximum_length, NULL numeric_scale, NULL numeric_precision, NULL character_octet_length, NULL character_set_catalog, NULL character_set_schema, NULL character_set_name, NULL collation_catalog, NULL collation_schema, NULL collation_name, NULL domain_catalog, NULL domain_schema, NULL domain_name, c.cid + 1 ordinal_position FROM sysibm_tables t, pragma_table_info(t.table_name) c",
                    "sysibm_sqlprimarykeys AS SELECT t.table_schema table_schem, t.table_name, 'PK_' || t.table_name pk_name, c.name column_name, c.pk key_seq FROM sysibm_tables t, pragma_table_info(t.table_name) c WHERE c.pk > 0",
                    "sysibm_sqlforeignkeys AS SELECT 'FK_' || t.table_name || '_' || f.id fk_Name, t.table_name fkTable_Name, f.\"from\" fkColumn_Name, f.\"table\" pkTable_Name, f.\"to\" pkColumn_Name, 3 update_Rule, 3 delete_Rule, t.table_schema pkTable_Schem, f.seq + 1 key_seq FROM sysibm_tables t, pragma_foreign_key_list(t.table_name) f",
                    "syscat_indexes AS SELECT t.table_schema indSchema, i.name indName, t.table_schema tabSchema, t.table_name tabName, i.seq + 1 iid, CASE i.\"unique\" WHEN 1 THEN 'U' ELSE 'D' END uniqueRule, -1 clusterRatio, 0 minPctUsed, (SELECT COUNT(*) FROM pragma_index_info(i.name)) colCount FROM sysibm_tables t, pragma_index_list(t.table_name) i",
                    "syscat_indexcoluse AS SELECT i.indSchema, i.indName, c.name colName, c.seqno + 1 colSeq FROM syscat_indexes i, pragma_index_info(i.indName) c",
                    "sysibm_routines AS SELECT 'CAPTURE' specific_catalog, " + strSchema + " specific_schema, name routine_name, name specific_name, created, altered last_altered FROM main.__procedures",
                    "syscat_routineparms AS SELECT " + strSchema + " routineSchema, routine_name specificName, parm_name parmName, ordinal FROM procedure_parameters",
                    "sysibm_sysprocparms AS SELECT " + strSchema + " procSchema, routine_name specificName, parm_name parmName, parm_mode, type_name typeName, NULL length, NULL scale FROM procedure_parameters",
                };
            }
        }

        /// <summary>
        /// SYSIBM.x and SYSCAT.x name the catalog views; CURRENT SCHEMA is the user's schema; "unique" is
        /// quoted; a selected x.table_name gets its name as alias, which SQLite's ORDER BY over a join takes.
        /// </summary>
        protected override string RewriteStatement(string strSql)
        {
            strSql = Regex.Replace(base.RewriteStatement(strSql), @"\b(SYSIBM|SYSCAT)\.(\w+)", "$1_$2", RegexOptions.IgnoreCase);
            strSql = Regex.Replace(strSql, @"\b(\w+)\.table_name,", "$1.table_name table_name,", RegexOptions.IgnoreCase);
            strSql = Regex.Replace(strSql, @"\bCURRENT[ _]SCHEMA\b", SchemaName("UID"), RegexOptions.IgnoreCase);
            return Regex.Replace(strSql, @"\bEND unique\b", "END \"unique\"", RegexOptions.IgnoreCase);
        }

        public override IDbCommand CreateCommand()
        {
            return new DB2Command(this);
        }

        /// <summary>SQLSTATE 08004: the server rejected the connection (SQL30061N, database not found).</summary>
        protected override Exception DatabaseNotFound(string strDatabase)
        {
            return new DB2Exception("08004", "SQL30061N The database alias or database name \"" + strDatabase + "\" was not found at the remote node.");
        }

        /// <summary>SQLSTATE 23505 for a unique key, 42704 for a missing table, 42601 for bad SQL.</summary>
        protected override Exception TranslateError(SqliteException oException)
        {
            string strMessage = oException.Message;
            string strState = "58004";
            if (strMessage.IndexOf("UNIQUE", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "23505";
            }
            else if (strMessage.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "42704";
            }
            else if (strMessage.IndexOf("syntax error", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                strState = "42601";
            }
            return new DB2Exception(strState, "SQLSTATE=" + strState + " " + strMessage);
        }
    }
}
