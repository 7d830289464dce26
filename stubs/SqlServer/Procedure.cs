// Stands in for the SQL Server database server: a stored procedure made by CREATE PROCEDURE, kept in its
// database's file (table __procedures) and read back when it is called.
using System;
using System.Collections.Generic;
using Mono.Data.Sqlite;

namespace SqlServer
{
    internal class Procedure
    {
        public const string Table = "__procedures";
        public string Name;
        public List<Parameter> Parameters = new List<Parameter>();
        public string Body;

        // Parses "CREATE PROC[EDURE] name [(] @p type [OUTPUT], ... [)] [WITH ...] AS body".
        public static Procedure Parse(string definition)
        {
            var t = Tokenizer.Tokenize(definition);
            int i = 2;
            var p = new Procedure();
            p.Name = t[i].Name;
            i++;
            // Only the last part of a dotted name is kept, so the schema is dropped and same-named
            // procedures in two schemas collide, unlike SQL Server.
            while (i < t.Count && t[i].Is(".")) { p.Name = t[i + 1].Name; i += 2; }
            bool paren = i < t.Count && t[i].Is("(");
            if (paren) i++;
            while (i < t.Count && t[i].Kind == 'v')
            {
                var prm = new Parameter { Name = t[i].Text };
                i++;
                if (t[i].Is("AS")) i++;
                int typeStart = i;
                i++;
                if (i < t.Count && t[i].Is(".")) i += 2;
                if (i < t.Count && t[i].Is("("))
                {
                    while (!t[i].Is(")")) i++;
                    i++;
                }
                prm.TypeName = definition.Substring(t[typeStart].Start, t[i - 1].End - t[typeStart].Start);
                // A parameter default (= 5) or READONLY is stepped over and kept nowhere, unlike
                // SQL Server, which stores parameter defaults.
                while (i < t.Count && !t[i].Is(",") && !t[i].Is(")") && !t[i].Is("AS") && !t[i].Is("WITH"))
                {
                    if (t[i].Is("OUT") || t[i].Is("OUTPUT")) prm.Output = true;
                    i++;
                }
                p.Parameters.Add(prm);
                if (i < t.Count && t[i].Is(",")) i++;
            }
            if (paren && i < t.Count && t[i].Is(")")) i++;
            while (i < t.Count && !t[i].Is("AS")) i++;
            if (i >= t.Count) throw new SqlError(156, "Incorrect syntax near the keyword 'PROCEDURE'. AS is missing.");
            p.Body = definition.Substring(t[i].End);
            return p;
        }

        private static void EnsureTable(SqliteConnection db)
        {
            using (var cmd = new SqliteCommand("CREATE TABLE IF NOT EXISTS main." + Table + " (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT, created TEXT, altered TEXT)", db)) cmd.ExecuteNonQuery();
        }

        public static Procedure Find(SqliteConnection db, string name)
        {
            EnsureTable(db);
            using (var cmd = new SqliteCommand("SELECT definition FROM main." + Table + " WHERE name = @n", db))
            {
                cmd.Parameters.Add(new SqliteParameter("@n", name));
                object o = cmd.ExecuteScalar();
                return o == null || o is DBNull ? null : Parse((string)o);
            }
        }

        // CREATE a procedure (error 2714 when it is there).
        public static void Save(SqliteConnection db, string definition)
        {
            Procedure p = Parse(definition);
            EnsureTable(db);
            if (Find(db, p.Name) != null) throw new SqlError(2714, "There is already an object named '" + p.Name + "' in the database.");
            string now = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff");
            string sql = "INSERT INTO main." + Table + " (name, definition, created, altered) VALUES (@n, @d, @t, @t)";
            using (var cmd = new SqliteCommand(sql, db))
            {
                cmd.Parameters.Add(new SqliteParameter("@n", p.Name));
                cmd.Parameters.Add(new SqliteParameter("@d", definition));
                cmd.Parameters.Add(new SqliteParameter("@t", now));
                cmd.ExecuteNonQuery();
            }
        }

        public static bool Drop(SqliteConnection db, string name)
        {
            EnsureTable(db);
            using (var cmd = new SqliteCommand("DELETE FROM main." + Table + " WHERE name = @n", db))
            {
                cmd.Parameters.Add(new SqliteParameter("@n", name));
                return cmd.ExecuteNonQuery() > 0;
            }
        }
    }
}
