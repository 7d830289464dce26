// Stands in for the SQL Server database server: the catalog views (sys.* and INFORMATION_SCHEMA.*), kept as
// tables of two in-memory databases attached to each session's connection and filled from the SQLite
// schema of the current database before a statement that reads them.
using System;
using System.Collections.Generic;
using System.Linq;
using Mono.Data.Sqlite;

namespace SqlServer
{
    internal static class Catalog
    {
        private const string Nc = " COLLATE NOCASE";

        private static readonly string[] s_astrTables =
        {
            "sys.databases (name TEXT" + Nc + ", database_id INT, create_date DATETIME, state INT, state_desc TEXT, compatibility_level INT, collation_name TEXT, user_access_desc TEXT, recovery_model_desc TEXT)",
            "sys.master_files (database_id INT, file_id INT, type INT, type_desc TEXT, name TEXT" + Nc + ", physical_name TEXT, state_desc TEXT, size INT)",
            "sys.dm_exec_sessions (session_id INT, host_name TEXT, program_name TEXT, login_name TEXT, database_id INT, status TEXT, is_user_process BIT)",
            "sys.objects (object_id INT, name TEXT" + Nc + ", principal_id INT, schema_id INT, parent_object_id INT, type TEXT, type_desc TEXT, create_date DATETIME, modify_date DATETIME, is_ms_shipped BIT)",
            "sys.columns (object_id INT, name TEXT" + Nc + ", column_id INT, max_length INT, is_nullable BIT, is_identity BIT)",
            "sys.indexes (object_id INT, name TEXT" + Nc + ", index_id INT, type INT, type_desc TEXT, is_unique BIT, is_primary_key BIT)",
            "sys.index_columns (object_id INT, index_id INT, index_column_id INT, column_id INT, key_ordinal INT)",
            "sys.sql_modules (object_id INT, definition TEXT)",
            "INFORMATION_SCHEMA.TABLES (TABLE_CATALOG TEXT, TABLE_SCHEMA TEXT, TABLE_NAME TEXT" + Nc + ", TABLE_TYPE TEXT)",
            "INFORMATION_SCHEMA.COLUMNS (TABLE_CATALOG TEXT, TABLE_SCHEMA TEXT, TABLE_NAME TEXT" + Nc + ", COLUMN_NAME TEXT" + Nc + ", ORDINAL_POSITION INT, COLUMN_DEFAULT TEXT, IS_NULLABLE TEXT, DATA_TYPE TEXT, CHARACTER_MAXIMUM_LENGTH INT, CHARACTER_OCTET_LENGTH INT, NUMERIC_PRECISION INT, NUMERIC_PRECISION_RADIX INT, NUMERIC_SCALE INT, DATETIME_PRECISION INT, CHARACTER_SET_CATALOG TEXT, CHARACTER_SET_SCHEMA TEXT, CHARACTER_SET_NAME TEXT, COLLATION_CATALOG TEXT, COLLATION_SCHEMA TEXT, COLLATION_NAME TEXT, DOMAIN_CATALOG TEXT, DOMAIN_SCHEMA TEXT, DOMAIN_NAME TEXT)",
            "INFORMATION_SCHEMA.TABLE_CONSTRAINTS (CONSTRAINT_CATALOG TEXT, CONSTRAINT_SCHEMA TEXT, CONSTRAINT_NAME TEXT" + Nc + ", TABLE_CATALOG TEXT, TABLE_SCHEMA TEXT, TABLE_NAME TEXT" + Nc + ", CONSTRAINT_TYPE TEXT, IS_DEFERRABLE TEXT, INITIALLY_DEFERRED TEXT)",
            "INFORMATION_SCHEMA.KEY_COLUMN_USAGE (CONSTRAINT_CATALOG TEXT, CONSTRAINT_SCHEMA TEXT, CONSTRAINT_NAME TEXT" + Nc + ", TABLE_CATALOG TEXT, TABLE_SCHEMA TEXT, TABLE_NAME TEXT" + Nc + ", COLUMN_NAME TEXT, ORDINAL_POSITION INT)",
            "INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS (CONSTRAINT_CATALOG TEXT, CONSTRAINT_SCHEMA TEXT, CONSTRAINT_NAME TEXT" + Nc + ", UNIQUE_CONSTRAINT_CATALOG TEXT, UNIQUE_CONSTRAINT_SCHEMA TEXT, UNIQUE_CONSTRAINT_NAME TEXT, MATCH_OPTION TEXT, UPDATE_RULE TEXT, DELETE_RULE TEXT)",
            "INFORMATION_SCHEMA.ROUTINES (SPECIFIC_CATALOG TEXT, SPECIFIC_SCHEMA TEXT, SPECIFIC_NAME TEXT" + Nc + ", ROUTINE_CATALOG TEXT, ROUTINE_SCHEMA TEXT, ROUTINE_NAME TEXT" + Nc + ", ROUTINE_TYPE TEXT, ROUTINE_DEFINITION TEXT, CREATED DATETIME, LAST_ALTERED DATETIME)",
            "INFORMATION_SCHEMA.PARAMETERS (SPECIFIC_CATALOG TEXT, SPECIFIC_SCHEMA TEXT, SPECIFIC_NAME TEXT" + Nc + ", ORDINAL_POSITION INT, PARAMETER_MODE TEXT, IS_RESULT TEXT, PARAMETER_NAME TEXT, DATA_TYPE TEXT, CHARACTER_MAXIMUM_LENGTH INT, CHARACTER_OCTET_LENGTH INT, NUMERIC_PRECISION INT, NUMERIC_SCALE INT)",
        };

        public static void CreateTables(Session s)
        {
            foreach (string t in s_astrTables) s.Exec("CREATE TABLE " + t);
        }

        private static void Insert(SqliteConnection db, string table, params object[] values)
        {
            string names = string.Join(", ", values.Select((v, i) => "@p" + i));
            using (var cmd = new SqliteCommand("INSERT INTO " + table + " VALUES (" + names + ")", db))
            {
                for (int i = 0; i < values.Length; i++) cmd.Parameters.Add(new SqliteParameter("@p" + i, values[i] ?? DBNull.Value));
                cmd.ExecuteNonQuery();
            }
        }

        private static List<object[]> Rows(SqliteConnection db, string sql)
        {
            var rows = new List<object[]>();
            using (var cmd = new SqliteCommand(sql, db))
            using (var r = cmd.ExecuteReader())
            {
                while (r.Read())
                {
                    var row = new object[r.FieldCount];
                    for (int i = 0; i < row.Length; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                    rows.Add(row);
                }
            }
            return rows;
        }

        // The base type, length, precision and scale of a declared column type such as "nvarchar(50)".
        private static void ParseType(string declared, out string type, out int? length, out int? precision, out int? scale)
        {
            declared = (declared ?? "").Trim();
            int paren = declared.IndexOf('(');
            type = (paren >= 0 ? declared.Substring(0, paren) : declared).Trim().ToLowerInvariant();
            if (type == "integer") type = "int";
            if (type == "") type = "sql_variant";
            length = null; precision = null; scale = null;
            string[] args = paren >= 0 ? declared.Substring(paren + 1).TrimEnd(')').Split(',') : new string[0];
            int a0 = 0, a1 = 0;
            bool has0 = args.Length > 0 && int.TryParse(args[0].Trim(), out a0), has1 = args.Length > 1 && int.TryParse(args[1].Trim(), out a1);
            switch (type)
            {
                case "int": precision = 10; scale = 0; break;
                case "bigint": precision = 19; scale = 0; break;
                case "smallint": precision = 5; scale = 0; break;
                case "tinyint": precision = 3; scale = 0; break;
                case "float": precision = 53; break;
                case "real": precision = 24; break;
                case "money": precision = 19; scale = 4; break;
                case "decimal": case "numeric": precision = has0 ? a0 : 18; scale = has1 ? a1 : 0; break;
                case "char": case "varchar": case "nchar": case "nvarchar": case "binary": case "varbinary":
                    length = has0 ? a0 : paren >= 0 ? -1 : (type == "varchar" || type == "nvarchar" || type == "varbinary") ? -1 : 1;
                    break;
                case "text": case "ntext": case "image": length = int.MaxValue; break;
            }
        }

        public static void Refresh(Session s)
        {
            SqliteConnection db = s.Db;
            // The rows for sys.databases take database_id from the name's position in
            // Server.DatabaseNames plus one. Compatibility level, collation, recovery model and
            // state are the same fixed values for every database. SQL Server assigns its own
            // database ids and reports each database's own settings.
            foreach (string t in s_astrTables) s.Exec("DELETE FROM " + t.Substring(0, t.IndexOf(' ')));
            Server server = s.Server;
            List<string> names = server.DatabaseNames();
            for (int i = 0; i < names.Count; i++)
            {
                string file = server.DatabaseFile(names[i]);
                var info = new System.IO.FileInfo(file);
                Insert(db, "sys.databases", names[i], i + 1, info.CreationTime, 0, "ONLINE", 110, "SQL_Latin1_General_CP1_CI_AS", "MULTI_USER", "SIMPLE");
                // Only the data file gets a row; in SQL Server every database also has a log file
                // row in sys.master_files.
                Insert(db, "sys.master_files", i + 1, 1, 0, "ROWS", names[i], file, "ONLINE", info.Length / 8192);
            }
            Session[] sessions;
            // Only logged-in client sessions are listed, each with is_user_process 1; SQL Server
            // also lists its system sessions, with is_user_process 0.
            lock (server.Sessions) sessions = server.Sessions.Where(x => x.LoggedIn).ToArray();
            foreach (Session x in sessions)
            {
                int id = names.FindIndex(n => n.Equals(x.Database, StringComparison.OrdinalIgnoreCase)) + 1;
                string status = x == s ? "running" : "sleeping";
                Insert(db, "sys.dm_exec_sessions", x.Spid, x.HostName, x.AppName, x.UserName, id, status, 1);
            }

            string catalog = s.Database;
            DateTime created = new System.IO.FileInfo(server.DatabaseFile(catalog)).CreationTime;
            var master = Rows(db, "SELECT rowid, type, name, tbl_name, sql FROM main.sqlite_master WHERE name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_%' ESCAPE '\\'");
            var tableIds = new Dictionary<string, long>(StringComparer.OrdinalIgnoreCase);
            foreach (object[] m in master.Where(m => (string)m[1] == "table" || (string)m[1] == "view")) tableIds[(string)m[2]] = (long)m[0];
            foreach (object[] m in master)
            {
                long id = (long)m[0];
                string type = (string)m[1], name = (string)m[2];
                if (type == "table")
                {
                    // Create and modify dates of every table, view, trigger and constraint here
                    // are the creation time of the database file, unlike SQL Server, which records
                    // them per object.
                    Insert(db, "sys.objects", id, name, null, 1, 0, "U", "USER_TABLE", created, created, 0);
                    Insert(db, "INFORMATION_SCHEMA.TABLES", catalog, "dbo", name, "BASE TABLE");
                    Table(db, catalog, id, name, tableIds, created);
                }
                else if (type == "view")
                {
                    Insert(db, "sys.objects", id, name, null, 1, 0, "V", "VIEW", created, created, 0);
                    Insert(db, "sys.sql_modules", id, m[4]);
                    Insert(db, "INFORMATION_SCHEMA.TABLES", catalog, "dbo", name, "VIEW");
                }
                else if (type == "trigger")
                {
                    long parent;
                    tableIds.TryGetValue((string)m[3], out parent);
                    Insert(db, "sys.objects", id, name, null, 1, parent, "TR", "SQL_TRIGGER", created, created, 0);
                    Insert(db, "sys.sql_modules", id, m[4]);
                }
            }
            bool hasProcedures = master.Count >= 0 && Rows(db, "SELECT 1 FROM main.sqlite_master WHERE name = '" + Procedure.Table + "'").Count > 0;
            if (!hasProcedures) return;
            foreach (object[] p in Rows(db, "SELECT rowid, name, definition, created, altered FROM main." + Procedure.Table))
            {
                long id = 1000000 + (long)p[0];
                string name = (string)p[1];
                Insert(db, "sys.objects", id, name, null, 1, 0, "P", "SQL_STORED_PROCEDURE", p[3], p[4], 0);
                Insert(db, "sys.sql_modules", id, p[2]);
                Insert(db, "INFORMATION_SCHEMA.ROUTINES", catalog, "dbo", name, catalog, "dbo", name, "PROCEDURE", p[2], p[3], p[4]);
                Procedure proc;
                try { proc = Procedure.Parse((string)p[2]); } catch (SqlError) { continue; }
                for (int i = 0; i < proc.Parameters.Count; i++)
                {
                    Parameter prm = proc.Parameters[i];
                    string type; int? length, precision, scale;
                    ParseType(prm.TypeName, out type, out length, out precision, out scale);
                    Insert(db, "INFORMATION_SCHEMA.PARAMETERS", catalog, "dbo", name, i + 1, prm.Output ? "INOUT" : "IN", "NO", prm.Name, type, length, Octets(type, length), precision, scale);
                }
            }
        }

        private static int? Octets(string type, int? length)
        {
            if (length == null) return null;
            return type.StartsWith("n") && length > 0 && length != int.MaxValue ? length * 2 : length;
        }

        private static string Quoted(string name) { return "\"" + name.Replace("\"", "\"\"") + "\""; }

        private static void Table(SqliteConnection db, string catalog, long id, string table, Dictionary<string, long> tableIds, DateTime created)
        {
            var columns = Rows(db, "PRAGMA main.table_info(" + Quoted(table) + ")");
            var pk = columns.Where(c => Convert.ToInt64(c[5]) > 0).OrderBy(c => Convert.ToInt64(c[5])).ToList();
            bool autoIncrement = pk.Count == 1 && ((string)pk[0][2]).Equals("INTEGER", StringComparison.OrdinalIgnoreCase);
            foreach (object[] c in columns)
            {
                string type; int? length, precision, scale;
                ParseType((string)c[2], out type, out length, out precision, out scale);
                bool isPk = Convert.ToInt64(c[5]) > 0;
                bool nullable = Convert.ToInt64(c[3]) == 0 && !isPk;
                bool chars = type.Contains("char") || type == "text" || type == "ntext";
                // max_length falls back to 8 for every type without a length, so an int column
                // shows 8 here where SQL Server shows 4.
                Insert(db, "sys.columns", id, c[1], Convert.ToInt64(c[0]) + 1, Octets(type, length) ?? 8, nullable ? 1 : 0, isPk && autoIncrement ? 1 : 0);
                // NUMERIC_PRECISION_RADIX is 10 for every type with a precision, float and real
                // included, which SQL Server reports with radix 2. DATETIME_PRECISION is 3 for any
                // type whose name contains "date", where SQL Server gives 0 for date and 7 for a
                // datetime2 of default scale.
                Insert(db, "INFORMATION_SCHEMA.COLUMNS", catalog, "dbo", table, c[1], Convert.ToInt64(c[0]) + 1, c[4] == null ? null : "(" + c[4] + ")",
                    nullable ? "YES" : "NO", type, length, Octets(type, length), precision, precision == null ? (int?)null : 10, scale,
                    type.Contains("date") ? (int?)3 : null, null, null, chars ? (type.StartsWith("n") ? "UNICODE" : "iso_1") : null,
                    null, null, chars ? "SQL_Latin1_General_CP1_CI_AS" : null, null, null, null);
            }
            string pkName = "PK_" + table;
            if (pk.Count > 0)
            {
                Insert(db, "sys.objects", 2000000 + id, pkName, null, 1, id, "PK", "PRIMARY_KEY_CONSTRAINT", created, created, 0);
                // The primary key is always reported as clustered index 1; SQL Server also allows
                // a nonclustered primary key.
                Insert(db, "sys.indexes", id, pkName, 1, 1, "CLUSTERED", 1, 1);
                Insert(db, "INFORMATION_SCHEMA.TABLE_CONSTRAINTS", catalog, "dbo", pkName, catalog, "dbo", table, "PRIMARY KEY", "NO", "NO");
                for (int i = 0; i < pk.Count; i++)
                {
                    Insert(db, "sys.index_columns", id, 1, i + 1, Convert.ToInt64(pk[i][0]) + 1, i + 1);
                    Insert(db, "INFORMATION_SCHEMA.KEY_COLUMN_USAGE", catalog, "dbo", pkName, catalog, "dbo", table, pk[i][1], i + 1);
                }
            }
            else Insert(db, "sys.indexes", id, null, 0, 0, "HEAP", 0, 0);
            int indexId = 2;
            foreach (object[] ix in Rows(db, "PRAGMA main.index_list(" + Quoted(table) + ")").OrderBy(r => (string)r[1]))
            {
                if ((string)ix[3] == "pk") continue;
                string name = (string)ix[1];
                bool unique = Convert.ToInt64(ix[2]) != 0;
                if (name.StartsWith("sqlite_autoindex")) name = "UQ_" + table + "_" + indexId;
                Insert(db, "sys.indexes", id, name, indexId, 2, "NONCLUSTERED", unique ? 1 : 0, 0);
                if ((string)ix[3] == "u") Insert(db, "INFORMATION_SCHEMA.TABLE_CONSTRAINTS", catalog, "dbo", name, catalog, "dbo", table, "UNIQUE", "NO", "NO");
                var cols = Rows(db, "PRAGMA main.index_info(" + Quoted((string)ix[1]) + ")");
                foreach (object[] col in cols)
                {
                    Insert(db, "sys.index_columns", id, indexId, Convert.ToInt64(col[0]) + 1, Convert.ToInt64(col[1]) + 1, Convert.ToInt64(col[0]) + 1);
                }
                indexId++;
            }
            foreach (var fk in Rows(db, "PRAGMA main.foreign_key_list(" + Quoted(table) + ")").GroupBy(r => Convert.ToInt64(r[0])))
            {
                string name = "FK_" + table + "_" + fk.First()[2] + (fk.Key > 0 ? "_" + fk.Key : "");
                string refTable = (string)fk.First()[2];
                long refId;
                tableIds.TryGetValue(refTable, out refId);
                Insert(db, "sys.objects", 3000000 + id * 100 + fk.Key, name, null, 1, id, "F", "FOREIGN_KEY_CONSTRAINT", created, created, 0);
                Insert(db, "INFORMATION_SCHEMA.TABLE_CONSTRAINTS", catalog, "dbo", name, catalog, "dbo", table, "FOREIGN KEY", "NO", "NO");
                Insert(db, "INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS", catalog, "dbo", name, catalog, "dbo", "PK_" + refTable, "SIMPLE", Rule(fk.First()[5]), Rule(fk.First()[6]));
                foreach (object[] col in fk.OrderBy(r => Convert.ToInt64(r[1])))
                {
                    Insert(db, "INFORMATION_SCHEMA.KEY_COLUMN_USAGE", catalog, "dbo", name, catalog, "dbo", table, col[3], Convert.ToInt64(col[1]) + 1);
                }
            }
        }

        private static string Rule(object sqliteRule)
        {
            string r = (sqliteRule as string ?? "NO ACTION").ToUpperInvariant();
            return r == "RESTRICT" ? "NO ACTION" : r;
        }
    }
}
