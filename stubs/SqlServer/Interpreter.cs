// Stands in for the SQL Server database server: runs T-SQL batches and procedures. Control flow, variables,
// transactions, procedures and the server-level statements are done here; the rest is rewritten and handed
// on to SQLite.
using System;
using System.Collections.Generic;
using System.Linq;
using Mono.Data.Sqlite;

namespace SqlServer
{
    internal class Interpreter
    {
        private readonly Session S;

        private class Frame
        {
            public Dictionary<string, object> Vars;
            public bool InProc;
            public int Status;
            public bool Returned;
        }

        public Interpreter(Session session) { S = session; }

        public static Dictionary<string, object> NewVars() { return new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase); }

        private byte DoneToken(Frame f) { return f.InProc ? (byte)0xFF : (byte)0xFD; }

        public int RunBatch(string sql, Dictionary<string, object> vars, bool inProc)
        {
            var f = new Frame { Vars = vars, InProc = inProc };
            foreach (Statement s in new Parser(sql).ParseAll())
            {
                Run(s, f);
                if (f.Returned) break;
            }
            return f.Status;
        }

        private void Run(Statement s, Frame f)
        {
            switch (s.Kind)
            {
                case "BLOCK":
                    foreach (Statement b in s.Body)
                    {
                        Run(b, f);
                        if (f.Returned) return;
                    }
                    return;
                case "IF":
                    if (Condition(s.Tokens, f)) Run(s.Body[0], f);
                    else if (s.Else != null) Run(s.Else, f);
                    return;
            }
            Simple(s, f);
        }

        private bool Condition(List<Token> cond, Frame f)
        {
            object v = Scalar("SELECT CASE WHEN ", cond, " THEN 1 ELSE 0 END", f);
            return Convert.ToInt64(v) == 1;
        }

        private object Scalar(string prefix, List<Token> expr, string suffix, Frame f)
        {
            var rw = new Rewriter(S, f.Vars);
            string sql = prefix + rw.Rewrite(expr) + suffix;
            ResultSet rs = Query(sql, rw, f);
            return rs != null && rs.Rows.Count > 0 ? rs.Rows[0][0] : null;
        }

        private static string NameAt(Statement s, int i)
        {
            if (i >= s.Tokens.Count) throw new SqlError(102, "Incorrect syntax near '" + s.Tokens[s.Tokens.Count - 1].Text + "'.");
            string name = s.Tokens[i].Name;
            while (i + 2 < s.Tokens.Count && s.Tokens[i + 1].Is(".")) { i += 2; name = s.Tokens[i].Name; }
            return name;
        }

        private static string DiskAt(Statement s)
        {
            int i = s.Tokens.FindIndex(t => t.Is("DISK"));
            if (i < 0 || i + 2 >= s.Tokens.Count || s.Tokens[i + 2].Kind != 's') throw new SqlError(102, "Incorrect syntax near '" + s.Tokens[0].Text + "'. DISK = 'file' is expected.");
            return s.Tokens[i + 2].StringValue;
        }

        private void Simple(Statement s, Frame f)
        {
            switch (s.First)
            {
                case "SELECT":
                    if (s.Tokens.Count > 2 && s.Tokens[1].Kind == 'v' && s.Tokens[2].Is("=")) { AssignSelect(s, f); return; }
                    break;
                case "CREATE":
                    {
                        string what = s.Word(1);
                        if (what == "PROC" || what == "PROCEDURE")
                        {
                            Procedure.Save(S.Db, s.Text);
                            Done(f, 0, -1);
                            return;
                        }
                        if (what == "DATABASE") { CreateDatabase(NameAt(s, 2)); Done(f, 0, -1); return; }
                        // CREATE FUNCTION and CREATE TRIGGER fail with error 156 here, while SQL
                        // Server runs them.
                        if (what == "FUNCTION" || what == "TRIGGER") throw new SqlError(156, "CREATE " + what + " is not supported by this SQL Server stand-in.");
                        break;
                    }
                case "DROP":
                    {
                        string what = s.Word(1);
                        int at = 2;
                        if (what == "DATABASE")
                        {
                            for (int i = at; i < s.Tokens.Count; i += 2) DropDatabase(s.Tokens[i].Name);
                            Done(f, 0, -1);
                            return;
                        }
                        if (what == "PROC" || what == "PROCEDURE")
                        {
                            string name = NameAt(s, at);
                            if (!Procedure.Drop(S.Db, name)) throw new SqlError(3701, "Cannot drop the procedure '" + name + "', because it does not exist or you do not have permission.");
                            Done(f, 0, -1);
                            return;
                        }
                        break;
                    }
                case "USE":
                    {
                        string old = S.Database;
                        S.OpenDatabase(NameAt(s, 1));
                        S.W.EnvChange(1, S.Database, old);
                        S.W.Message(false, 5701, 1, 0, "Changed database context to '" + S.Database + "'.", S.Server.Name, "", 1);
                        Done(f, 0, -1);
                        return;
                    }
                case "BACKUP": Backup(NameAt(s, 2), DiskAt(s)); Done(f, 0, -1); return;
                case "RESTORE": Restore(s, f); return;
                case "DECLARE": Declare(s, f); return;
                case "SET": Set(s, f); return;
                case "EXEC":
                case "EXECUTE": Exec(s, f); return;
                case "RETURN":
                    f.Status = s.Tokens.Count > 1 ? Convert.ToInt32(Scalar("SELECT ", s.Tokens.GetRange(1, s.Tokens.Count - 1), "", f) ?? 0) : 0;
                    f.Returned = true;
                    return;
                case "BEGIN": S.BeginTransaction(); Done(f, 0, -1); return;
                case "COMMIT": S.CommitTransaction(); Done(f, 0, -1); return;
                case "ROLLBACK": S.RollbackTransaction(); Done(f, 0, -1); return;
                case "DBCC":
                    Dbcc(s.Word(1));
                    Done(f, 0, -1);
                    return;
            }
            Statement(s, f);
        }

        // DBCC SHRINKDATABASE is SQLite's VACUUM; DBCC CHECKDB its integrity check, whose findings are an error.
        private void Dbcc(string what)
        {
            try
            {
                if (what == "SHRINKDATABASE") { S.Exec("VACUUM"); return; }
                if (what != "CHECKDB") throw new SqlError(2526, "Incorrect DBCC statement. Check the documentation for the correct DBCC syntax and options.");
                var found = new List<string>();
                using (var cmd = new SqliteCommand("PRAGMA integrity_check", S.Db))
                using (var r = cmd.ExecuteReader())
                    while (r.Read()) found.Add(r.GetString(0));
                if (found.Count != 1 || found[0] != "ok") throw new SqlError(8928, "CHECKDB found consistency errors in database '" + S.Database + "': " + string.Join("; ", found));
                S.W.Message(false, 8989, 1, 0, "CHECKDB found 0 allocation errors and 0 consistency errors in database '" + S.Database + "'.", S.Server.Name, "", 1);
            }
            catch (SqliteException e) { throw Translate(e); }
        }

        // Runs a statement on SQLite and sends its rows or its count.
        private void Statement(Statement s, Frame f)
        {
            var rw = new Rewriter(S, f.Vars);
            string sql = rw.Rewrite(s.Tokens);
            ResultSet rs = Query(sql, rw, f);
            string first = s.First;
            bool dml = first == "INSERT" || first == "UPDATE" || first == "DELETE" || (first == "WITH" && rs == null);
            if (rs != null)
            {
                S.W.ColMetadata(rs);
                S.W.Rows(rs);
                S.LastRowCount = rs.Rows.Count;
                Done(f, 0xC1, rs.Rows.Count);
            }
            else
            {
                Done(f, first == "INSERT" ? 0xC3 : first == "DELETE" ? 0xC4 : first == "UPDATE" ? 0xC5 : 0, dml ? S.LastRowCount : -1);
            }
        }

        private void Done(Frame f, int curCmd, long count)
        {
            ushort status = TdsWriter.DoneMore;
            if (count >= 0 && !S.NoCount) status |= TdsWriter.DoneCount;
            S.W.Done(DoneToken(f), status, (ushort)curCmd, Math.Max(count, 0));
        }

        // Hands one SQLite statement on with the variables it names bound; null when it returns no columns.
        private ResultSet Query(string sql, Rewriter rw, Frame f)
        {
            foreach (var l in rw.Locks)
            {
                S.Server.Locks.Acquire(S, S.Database + "." + l.Item1, l.Item2, l.Item3 ? 0 : S.LockTimeout);
            }
            try
            {
                if (System.Text.RegularExpressions.Regex.IsMatch(sql, @"\b(sys|information_schema)\s*\.", System.Text.RegularExpressions.RegexOptions.IgnoreCase)) Catalog.Refresh(S);
                if (!sql.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase)) S.BeforeWrite();
                using (var cmd = new SqliteCommand(sql, S.Db) { CommandTimeout = S.SqliteTimeout })
                {
                    foreach (string v in rw.Variables)
                    {
                        object value;
                        if (!f.Vars.TryGetValue(v, out value)) throw new SqlError(137, "Must declare the scalar variable \"" + v + "\".", 15, 2);
                        cmd.Parameters.Add(new SqliteParameter(v, ToSqlite(value)));
                    }
                    using (SqliteDataReader r = cmd.ExecuteReader())
                    {
                        if (r.FieldCount > 0) return ResultSet.Read(r);
                    }
                    cmd.CommandText = "SELECT changes()";
                    cmd.Parameters.Clear();
                    S.LastRowCount = Convert.ToInt64(cmd.ExecuteScalar());
                    return null;
                }
            }
            catch (SqliteException e) { throw Translate(e); }
            finally
            {
                if (S.TranCount == 0 && rw.Locks.Count > 0) S.Server.Locks.ReleaseAll(S);
            }
        }

        private static object ToSqlite(object v)
        {
            if (v == null) return DBNull.Value;
            if (v is bool) return (bool)v ? 1L : 0L;
            if (v is decimal) return (double)(decimal)v;
            if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff");
            return v;
        }

        // SQLite's errors as the SQL Server errors that callers look for.
        public static SqlError Translate(SqliteException e)
        {
            string m = e.Message;
            int nl = m.IndexOf('\n');
            string detail = nl >= 0 ? m.Substring(nl + 1).Trim() : m;
            System.Text.RegularExpressions.Match x;
            if ((x = System.Text.RegularExpressions.Regex.Match(m, @"no such table: (?:main\.)?(\S+)")).Success) return new SqlError(208, "Invalid object name '" + x.Groups[1].Value + "'.");
            if ((x = System.Text.RegularExpressions.Regex.Match(m, @"no such column: (\S+)")).Success) return new SqlError(207, "Invalid column name '" + x.Groups[1].Value + "'.");
            if ((x = System.Text.RegularExpressions.Regex.Match(m, @"(?:table|index|view|trigger) (\S+) already exists")).Success) return new SqlError(2714, "There is already an object named '" + x.Groups[1].Value.Trim('"') + "' in the database.");
            // Duplicate-key, NULL and foreign-key errors carry SQLite's detail text instead of the
            // constraint and object names that SQL Server puts in these messages. Any SQLite error
            // not matched here comes out as number 50000.
            if (m.Contains("UNIQUE constraint failed")) return new SqlError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" + detail + ").", 14);
            if (m.Contains("NOT NULL constraint failed")) return new SqlError(515, "Cannot insert the value NULL into column (" + detail + "); column does not allow nulls.");
            if (m.Contains("FOREIGN KEY constraint failed")) return new SqlError(547, "The statement conflicted with a FOREIGN KEY constraint.");
            if (m.Contains("database is locked") || m.Contains("database table is locked")) return new SqlError(1222, "Lock request time out period exceeded.");
            if ((x = System.Text.RegularExpressions.Regex.Match(m, @"no such function: (\S+)")).Success) return new SqlError(195, "'" + x.Groups[1].Value + "' is not a recognized built-in function name.", 15);
            if ((x = System.Text.RegularExpressions.Regex.Match(m, "near \"([^\"]*)\": syntax error")).Success) return new SqlError(102, "Incorrect syntax near '" + x.Groups[1].Value + "'.", 15);
            return new SqlError(50000, detail);
        }

        private void AssignSelect(Statement s, Frame f)
        {
            var targets = new List<string>();
            var expr = new List<Token> { s.Tokens[0] };
            int depth = 0;
            bool atItem = true;
            for (int i = 1; i < s.Tokens.Count; i++)
            {
                Token t = s.Tokens[i];
                if (t.Is("(")) depth++;
                else if (t.Is(")")) depth--;
                if (depth == 0 && atItem && t.Kind == 'v' && i + 1 < s.Tokens.Count && s.Tokens[i + 1].Is("="))
                {
                    targets.Add(t.Text);
                    i++;
                    atItem = false;
                    continue;
                }
                atItem = depth == 0 && t.Is(",");
                expr.Add(t);
            }
            var rw = new Rewriter(S, f.Vars);
            ResultSet rs = Query(rw.Rewrite(expr), rw, f);
            if (rs != null && rs.Rows.Count > 0)
            {
                object[] last = rs.Rows[rs.Rows.Count - 1];
                for (int i = 0; i < targets.Count && i < last.Length; i++) SetVar(f, targets[i], last[i]);
            }
            S.LastRowCount = rs == null ? 0 : rs.Rows.Count;
        }

        private static void SetVar(Frame f, string name, object value)
        {
            if (!f.Vars.ContainsKey(name)) throw new SqlError(137, "Must declare the scalar variable \"" + name + "\".", 15, 2);
            f.Vars[name] = value;
        }

        private void Declare(Statement s, Frame f)
        {
            int i = 1;
            while (i < s.Tokens.Count)
            {
                string name = s.Tokens[i].Text;
                i++;
                if (i < s.Tokens.Count && s.Tokens[i].Is("AS")) i++;
                // Table variables are refused. Otherwise each variable starts as NULL and keeps
                // its initializer's value as SQLite returns it, with none of the conversion to the
                // declared type that SQL Server applies.
                if (i < s.Tokens.Count && s.Tokens[i].Is("TABLE")) throw new SqlError(156, "Table variables are not supported by this SQL Server stand-in.");
                int depth = 0, start = -1;
                f.Vars[name] = null;
                for (; i < s.Tokens.Count; i++)
                {
                    Token t = s.Tokens[i];
                    if (t.Is("(")) depth++;
                    else if (t.Is(")")) depth--;
                    else if (depth == 0 && t.Is(",")) break;
                    else if (depth == 0 && t.Is("=") && start < 0) start = i + 1;
                }
                if (start > 0) f.Vars[name] = Scalar("SELECT ", s.Tokens.GetRange(start, i - start), "", f);
                i++;
            }
        }

        private void Set(Statement s, Frame f)
        {
            if (s.Tokens.Count > 2 && s.Tokens[1].Kind == 'v')
            {
                string name = s.Tokens[1].Text;
                var expr = s.Tokens.GetRange(3, s.Tokens.Count - 3);
                SetVar(f, name, Scalar("SELECT ", expr, "", f));
                return;
            }
            // Only NOCOUNT and LOCK_TIMEOUT take effect; any other SET option is accepted and
            // ignored here, unlike SQL Server, which applies it.
            string option = s.Word(1);
            if (option == "NOCOUNT") S.NoCount = s.Word(2) == "ON";
            else if (option == "LOCK_TIMEOUT")
            {
                S.LockTimeout = Convert.ToInt32(Scalar("SELECT ", s.Tokens.GetRange(2, s.Tokens.Count - 2), "", f));
            }
        }

        // EXEC procedure [@name =] value [OUTPUT], ...
        private void Exec(Statement s, Frame f)
        {
            var t = s.Tokens;
            if (t.Count < 2 || t[1].Is("AS")) return;
            int i = 1;
            string name = t[i].Name;
            i++;
            while (i + 1 < t.Count && t[i].Is(".")) { name = t[i + 1].Name; i += 2; }
            var parameters = new List<Parameter>();
            var targets = new List<string>();
            while (i < t.Count)
            {
                var p = new Parameter();
                if (t[i].Kind == 'v' && i + 1 < t.Count && t[i + 1].Is("=")) { p.Name = t[i].Text; i += 2; }
                int start = i, depth = 0;
                for (; i < t.Count; i++)
                {
                    if (t[i].Is("(")) depth++;
                    else if (t[i].Is(")")) depth--;
                    else if (depth == 0 && (t[i].Is(",") || t[i].Is("OUTPUT") || t[i].Is("OUT"))) break;
                }
                var expr = t.GetRange(start, i - start);
                if (expr.Count == 1 && expr[0].Is("DEFAULT")) { i++; continue; }
                p.Value = Scalar("SELECT ", expr, "", f);
                string target = null;
                if (i < t.Count && (t[i].Is("OUTPUT") || t[i].Is("OUT")))
                {
                    p.Output = true;
                    if (expr.Count == 1 && expr[0].Kind == 'v') target = expr[0].Text;
                    i++;
                }
                p.Type = TdsType.For(p.Value == null ? typeof(string) : p.Value.GetType(), true);
                parameters.Add(p);
                targets.Add(target);
                if (i < t.Count && t[i].Is(",")) i++;
            }
            CallProcedure(name, parameters);
            for (int k = 0; k < parameters.Count; k++)
            {
                if (targets[k] != null) SetVar(f, targets[k], parameters[k].Value);
            }
        }

        // Runs sp_executesql or a stored procedure; output parameters get their values back.
        public int CallProcedure(string name, List<Parameter> parameters)
        {
            if (name.StartsWith("sys.", StringComparison.OrdinalIgnoreCase) || name.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase)) name = name.Substring(4);
            var vars = NewVars();
            int status;
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            {
                if (parameters.Count == 0) throw new SqlError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.");
                if (parameters.Count > 1 && parameters[1].Value != null)
                {
                    foreach (Parameter d in Procedure.Parse("CREATE PROCEDURE p " + parameters[1].Value + " AS").Parameters) vars[d.Name] = null;
                }
                // Declared parameters of sp_executesql that are not supplied start as NULL here,
                // where SQL Server reports a missing parameter; supplied values after the first
                // two are matched by name only.
                foreach (Parameter p in parameters.Skip(2))
                {
                    if (!vars.ContainsKey(p.Name)) throw new SqlError(8145, p.Name + " is not a parameter for procedure sp_executesql.");
                    vars[p.Name] = p.Value;
                }
                status = RunBatch(Convert.ToString(parameters[0].Value), vars, true);
                foreach (Parameter p in parameters.Skip(2)) if (p.Output) p.Value = vars[p.Name];
                return status;
            }
            Procedure proc = Procedure.Find(S.Db, name);
            if (proc == null) throw new SqlError(2812, "Could not find stored procedure '" + name + "'.");
            var bound = new Parameter[proc.Parameters.Count];
            for (int i = 0; i < parameters.Count; i++)
            {
                Parameter p = parameters[i];
                int at = string.IsNullOrEmpty(p.Name) ? i : proc.Parameters.FindIndex(d => d.Name.Equals(p.Name, StringComparison.OrdinalIgnoreCase));
                if (at < 0 || at >= bound.Length) throw new SqlError(8145, p.Name + " is not a parameter for procedure " + proc.Name + ".");
                bound[at] = p;
            }
            for (int i = 0; i < bound.Length; i++)
            {
                Parameter d = proc.Parameters[i];
                // A parameter that is left out or passed as DEFAULT gives error 201 here even if
                // the procedure declares a default value for it, which SQL Server would use
                // instead.
                if (bound[i] == null) throw new SqlError(201, "Procedure or function '" + proc.Name + "' expects parameter '" + d.Name + "', which was not supplied.");
                vars[d.Name] = bound[i].Value;
            }
            // SET options made inside a procedure end with it.
            bool noCount = S.NoCount;
            try { status = RunBatch(proc.Body, vars, true); }
            finally { S.NoCount = noCount; }
            for (int i = 0; i < bound.Length; i++)
            {
                if (bound[i] != null && bound[i].Output && proc.Parameters[i].Output) bound[i].Value = vars[proc.Parameters[i].Name];
            }
            return status;
        }

        // Server-level statements on the data folder.

        private void CreateDatabase(string name)
        {
            if (S.Server.DatabaseFile(name) != null) throw new SqlError(1801, "Database '" + name + "' already exists. Choose a different database name.");
            if (name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 || name.Length == 0) throw new SqlError(102, "Incorrect syntax near '" + name + "'.");
            // The new database is a single empty SQLite file named after it with an .mdf suffix;
            // SQL Server also creates a log file.
            SqliteConnection.CreateFile(System.IO.Path.Combine(S.Server.DataDir, name + ".mdf"));
        }

        private void DropDatabase(string name)
        {
            string file = S.Server.DatabaseFile(name);
            if (file == null)
            {
                throw new SqlError(3701, "Cannot drop the database '" + name + "', because it does not exist or you do not have permission.");
            }
            if (name.Equals("master", StringComparison.OrdinalIgnoreCase)) throw new SqlError(3708, "Cannot drop the database 'master' because it is a system database.");
            if (S.Server.InUse(name, S) || S.Database.Equals(name, StringComparison.OrdinalIgnoreCase)) throw new SqlError(3702, "Cannot drop database \"" + name + "\" because it is currently in use.");
            DeleteFiles(file);
        }

        private static void DeleteFiles(string file)
        {
            foreach (string suffix in new[] { "", "-wal", "-shm", "-journal" })
            {
                if (System.IO.File.Exists(file + suffix)) System.IO.File.Delete(file + suffix);
            }
        }

        // A backup is a SQLite copy of the database that also holds a table __backup naming its origin.
        private void Backup(string database, string disk)
        {
            string file = S.Server.DatabaseFile(database);
            if (file == null) throw new SqlError(911, "Database '" + database + "' does not exist. Make sure that the name is entered correctly.");
            try
            {
                DeleteFiles(disk);
                using (var source = new SqliteConnection("Data Source=" + file + ";Version=3;Pooling=False"))
                {
                    source.Open();
                    using (var cmd = new SqliteCommand("VACUUM INTO @f", source))
                    {
                        cmd.Parameters.Add(new SqliteParameter("@f", disk));
                        cmd.ExecuteNonQuery();
                    }
                }
                using (var target = new SqliteConnection("Data Source=" + disk + ";Version=3;Pooling=False"))
                {
                    target.Open();
                    using (var cmd = new SqliteCommand("PRAGMA journal_mode = DELETE; CREATE TABLE __backup (database_name TEXT, physical_name TEXT); INSERT INTO __backup VALUES (@d, @p)", target))
                    {
                        cmd.Parameters.Add(new SqliteParameter("@d", System.IO.Path.GetFileNameWithoutExtension(file)));
                        cmd.Parameters.Add(new SqliteParameter("@p", file));
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e) when (e is SqliteException || e is System.IO.IOException || e is UnauthorizedAccessException)
            {
                S.Error(new SqlError(3201, "Cannot open backup device '" + disk + "'. Operating system error: " + e.Message), null);
                throw new SqlError(3013, "BACKUP DATABASE is terminating abnormally.");
            }
            S.W.Message(false, 3014, 1, 0, "BACKUP DATABASE successfully processed for database '" + database + "'.", S.Server.Name, "", 1);
        }

        // database name and original file of a backup file; errors 3201/3241 when it is none.
        private string[] BackupInfo(string disk, string statement)
        {
            if (!System.IO.File.Exists(disk))
            {
                S.Error(new SqlError(3201, "Cannot open backup device '" + disk + "'. Operating system error 2(The system cannot find the file specified.)."), null);
                throw new SqlError(3013, statement + " is terminating abnormally.");
            }
            try
            {
                using (var c = new SqliteConnection("Data Source=" + disk + ";Version=3;Pooling=False;Read Only=True"))
                {
                    c.Open();
                    using (var cmd = new SqliteCommand("PRAGMA integrity_check", c))
                    {
                        if (!"ok".Equals(cmd.ExecuteScalar())) throw new SqliteException("integrity");
                    }
                    using (var cmd = new SqliteCommand("SELECT database_name, physical_name FROM __backup", c))
                    using (var r = cmd.ExecuteReader())
                    {
                        r.Read();
                        return new[] { r.GetString(0), r.GetString(1) };
                    }
                }
            }
            catch (SqliteException)
            {
                S.Error(new SqlError(3241, "The media family on device '" + disk + "' is incorrectly formed. SQL Server cannot process this media family."), null);
                throw new SqlError(3013, statement + " is terminating abnormally.");
            }
        }

        private void Restore(Statement s, Frame f)
        {
            string what = s.Word(1);
            string disk = DiskAt(s);
            if (what == "VERIFYONLY")
            {
                // VERIFYONLY checks only that the file passes SQLite's integrity check and has a
                // readable __backup row.
                BackupInfo(disk, "VERIFY DATABASE");
                S.W.Message(false, 3262, 1, 0, "The backup set on file 1 is valid.", S.Server.Name, "", 1);
                Done(f, 0, -1);
                return;
            }
            if (what == "FILELISTONLY")
            {
                string[] info = BackupInfo(disk, "RESTORE " + what);
                var rs = new ResultSet();
                rs.Names.AddRange(new[] { "LogicalName", "PhysicalName", "Type", "FileGroupName", "FileId" });
                rs.Rows.Add(new object[] { info[0], info[1], "D", "PRIMARY", 1 });
                // RESTORE FILELISTONLY gives five columns and one data-file row; SQL Server
                // returns many more columns and also a row for the log file.
                foreach (object v in rs.Rows[0]) rs.Types.Add(TdsType.For(v.GetType(), false));
                S.W.ColMetadata(rs);
                S.W.Rows(rs);
                Done(f, 0xC1, 1);
                return;
            }
            if (what != "DATABASE") throw new SqlError(102, "Incorrect syntax near '" + s.Tokens[1].Text + "'.");
            string name = NameAt(s, 2);
            string[] backup = BackupInfo(disk, "RESTORE DATABASE");
            string file = S.Server.DatabaseFile(name);
            bool replace = s.Tokens.Any(t => t.Is("REPLACE"));
            if (file != null && !replace && !backup[0].Equals(name, StringComparison.OrdinalIgnoreCase))
            {
                throw new SqlError(3154, "The backup set holds a backup of a database other than the existing '" + name + "' database.");
            }
            if (file != null && (S.Server.InUse(name, S) || S.Database.Equals(name, StringComparison.OrdinalIgnoreCase)))
            {
                throw new SqlError(3101, "Exclusive access could not be obtained because the database is in use.");
            }
            file = file ?? System.IO.Path.Combine(S.Server.DataDir, name + ".mdf");
            DeleteFiles(file);
            System.IO.File.Copy(disk, file);
            using (var c = new SqliteConnection("Data Source=" + file + ";Version=3;Pooling=False"))
            {
                c.Open();
                using (var cmd = new SqliteCommand("DROP TABLE __backup", c)) cmd.ExecuteNonQuery();
            }
            S.W.Message(false, 3014, 1, 0, "RESTORE DATABASE successfully processed for database '" + name + "'.", S.Server.Name, "", 1);
            Done(f, 0, -1);
        }
    }
}
