// Stands in for the SQL Server database server: rewrites the T-SQL forms that the callers send into SQLite's
// (TOP n, GETDATE(), ISNULL, [dbo]., N'...', IDENTITY, table hints, the catalog functions, ...).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServer
{
    internal class Rewriter
    {
        private static readonly HashSet<string> s_oHints = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "NOLOCK", "XLOCK", "ROWLOCK", "PAGLOCK", "TABLOCK", "TABLOCKX", "UPDLOCK", "HOLDLOCK", "SERIALIZABLE", "READPAST",
            "READCOMMITTED", "REPEATABLEREAD", "NOWAIT", "READUNCOMMITTED", "READCOMMITTEDLOCK", "FORCESEEK", "NOEXPAND"
        };

        private readonly Session m_oSession;
        private readonly Dictionary<string, object> m_oValues;
        public readonly List<string> Variables = new List<string>();
        // table, exclusive, nowait
        public readonly List<Tuple<string, bool, bool>> Locks = new List<Tuple<string, bool, bool>>();

        // values: the variables in scope, so that '+' beside a string variable becomes concatenation
        public Rewriter(Session session, Dictionary<string, object> values = null) { m_oSession = session; m_oValues = values; }

        private bool IsString(Token t)
        {
            object v;
            return t.Kind == 's' || (t.Kind == 'v' && m_oValues != null && m_oValues.TryGetValue(t.Text, out v) && v is string);
        }

        public string Rewrite(List<Token> tokens)
        {
            tokens = Prepare(tokens);
            return Range(tokens, 0, tokens.Count);
        }

        // Statement-level changes: names, hints, CREATE TABLE and the T-SQL statement forms SQLite lacks.
        private List<Token> Prepare(List<Token> input)
        {
            var t = new List<Token>();
            for (int i = 0; i < input.Count; i++)
            {
                Token k = input[i];
                // [dbo].name and dbo.name lose their schema.
                if ((k.Kind == 'w' || k.Kind == 'i') && k.Name.Equals("dbo", StringComparison.OrdinalIgnoreCase) && i + 2 < input.Count && input[i + 1].Is(".") && (input[i + 2].Kind == 'w' || input[i + 2].Kind == 'i'))
                {
                    i++;
                    continue;
                }
                // WITH (XLOCK, NOWAIT) and (NOLOCK) after a table.
                int hintStart = k.Is("WITH") && i + 1 < input.Count && input[i + 1].Is("(") ? i + 2 : k.Is("(") && t.Count > 0 && (t[t.Count - 1].Kind == 'w' || t[t.Count - 1].Kind == 'i') ? i + 1 : -1;
                if (hintStart > 0 && hintStart < input.Count && input[hintStart].Kind == 'w' && s_oHints.Contains(input[hintStart].Text))
                {
                    int j = hintStart;
                    bool exclusive = false, shared = false, nowait = false;
                    for (; j < input.Count && !input[j].Is(")"); j++)
                    {
                        string h = input[j].Upper;
                        if (h == "XLOCK" || h == "TABLOCKX" || h == "UPDLOCK") exclusive = true;
                        if (h == "HOLDLOCK" || h == "SERIALIZABLE" || h == "REPEATABLEREAD" || h == "TABLOCK") shared = true;
                        if (h == "NOWAIT") nowait = true;
                    }
                    if (exclusive || shared)
                    {
                        int n = t.Count - 1;
                        if (n >= 1 && !IsClauseWord(t[n - 1]) && !t[n - 1].Is(",")) n = t[n - 1].Is("AS") ? n - 2 : n - 1;
                        if (n >= 0) Locks.Add(Tuple.Create(t[n].Name, exclusive, nowait));
                    }
                    i = j;
                    continue;
                }
                if (k.Is("CLUSTERED") || k.Is("NONCLUSTERED")) continue;
                // ON [PRIMARY] / TEXTIMAGE_ON [PRIMARY]
                if ((k.Is("ON") || k.Is("TEXTIMAGE_ON")) && i + 1 < input.Count && input[i + 1].Kind == 'i' && input[i + 1].Name.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase))
                {
                    i++;
                    continue;
                }
                // nvarchar(MAX) -> nvarchar
                if (k.Is("(") && i + 2 < input.Count && input[i + 1].Is("MAX") && input[i + 2].Is(")"))
                {
                    i += 2;
                    continue;
                }
                t.Add(k);
            }
            if (t.Count > 1 && t[0].Is("DELETE") && !t[1].Is("FROM")) t.Insert(1, new Token('w', "FROM", 0, 0));
            if (t.Count > 1 && t[0].Is("INSERT") && !t[1].Is("INTO")) t.Insert(1, new Token('w', "INTO", 0, 0));
            if (t.Count > 2 && t[0].Is("TRUNCATE") && t[1].Is("TABLE"))
            {
                t[0] = new Token('w', "DELETE", 0, 0);
                t[1] = new Token('w', "FROM", 0, 0);
            }
            if (t.Count > 2 && t[0].Is("DROP") && t[1].Is("INDEX"))
            {
                int on = t.FindIndex(x => x.Is("ON"));
                if (on > 0) t.RemoveRange(on, t.Count - on);
                if (t.Count == 5 && t[3].Is(".")) t.RemoveRange(2, 2);
            }
            if (t.Count > 4 && t[0].Is("ALTER") && t[1].Is("TABLE") && t[3].Is("ADD") && !t[4].Is("COLUMN") && !t[4].Is("CONSTRAINT"))
            {
                t.Insert(4, new Token('w', "COLUMN", 0, 0));
            }
            if (t.Count > 2 && t[0].Is("CREATE") && t[1].Is("TABLE")) t = CreateTable(t);
            return t;
        }

        private static bool IsClauseWord(Token t)
        {
            return t.Is("FROM") || t.Is("JOIN") || t.Is("UPDATE") || t.Is("INTO") || t.Is("DELETE");
        }

        // An IDENTITY column becomes SQLite's INTEGER PRIMARY KEY AUTOINCREMENT.
        private static List<Token> CreateTable(List<Token> t)
        {
            int id = t.FindIndex(x => x.Is("IDENTITY"));
            if (id < 0) return t;
            // the column's name and type stand after the last ',' or '(' at depth 1 before IDENTITY
            int depth = 0, colStart = -1;
            for (int i = 0; i < id; i++)
            {
                if (t[i].Is("(")) { depth++; if (depth == 1) colStart = i + 1; }
                else if (t[i].Is(")")) depth--;
                else if (t[i].Is(",") && depth == 1) colStart = i + 1;
            }
            if (colStart < 0) return t;
            string column = t[colStart].Name;
            int idEnd = id + 1;
            if (idEnd < t.Count && t[idEnd].Is("("))
            {
                while (idEnd < t.Count && !t[idEnd].Is(")")) idEnd++;
                idEnd++;
            }
            // the column definition ends at the next ',' or ')' at depth 1
            int colEnd = idEnd;
            for (int d = 1; colEnd < t.Count; colEnd++)
            {
                if (t[colEnd].Is("(")) d++;
                else if (t[colEnd].Is(")")) { if (--d == 0) break; }
                else if (t[colEnd].Is(",") && d == 1) break;
            }
            var result = new List<Token>(t.GetRange(0, colStart + 1));
            result.Add(new Token('w', "INTEGER", 0, 0));
            result.Add(new Token('w', "PRIMARY", 0, 0));
            result.Add(new Token('w', "KEY", 0, 0));
            result.Add(new Token('w', "AUTOINCREMENT", 0, 0));
            for (int i = idEnd; i < colEnd; i++)
            {
                if (t[i].Is("PRIMARY") && i + 1 < colEnd && t[i + 1].Is("KEY")) { i++; continue; }
                result.Add(t[i]);
            }
            var rest = t.GetRange(colEnd, t.Count - colEnd);
            // a table-level PRIMARY KEY (column) on the identity column goes, since the column already holds it
            for (int i = 0; i + 3 < rest.Count; i++)
            {
                if (!rest[i].Is("PRIMARY") || !rest[i + 1].Is("KEY") || !rest[i + 2].Is("(")) continue;
                int close = rest.FindIndex(i + 2, x => x.Is(")"));
                var cols = rest.GetRange(i + 3, close - i - 3).Where(x => x.Kind == 'w' || x.Kind == 'i').Where(x => !x.Is("ASC") && !x.Is("DESC")).ToList();
                if (cols.Count != 1 || !cols[0].Name.Equals(column, StringComparison.OrdinalIgnoreCase)) continue;
                int from = i;
                if (from >= 2 && rest[from - 2].Is("CONSTRAINT")) from -= 2;
                if (from >= 1 && rest[from - 1].Is(",")) from--;
                rest.RemoveRange(from, close - from + 1);
                break;
            }
            result.AddRange(rest);
            return result;
        }

        private static int Close(List<Token> t, int open, int end)
        {
            int depth = 0;
            for (int i = open; i < end; i++)
            {
                if (t[i].Is("(")) depth++;
                else if (t[i].Is(")") && --depth == 0) return i;
            }
            throw new SqlError(102, "Incorrect syntax near '('.");
        }

        private List<string> Args(List<Token> t, int open, int close)
        {
            var args = new List<string>();
            int depth = 0, start = open + 1;
            for (int i = open + 1; i < close; i++)
            {
                if (t[i].Is("(")) depth++;
                else if (t[i].Is(")")) depth--;
                else if (t[i].Is(",") && depth == 0)
                {
                    args.Add(Range(t, start, i));
                    start = i + 1;
                }
            }
            if (close > open + 1) args.Add(Range(t, start, close));
            return args;
        }

        private static string Quote(string s) { return "'" + (s ?? "").Replace("'", "''") + "'"; }

        // Rewrites tokens [from, to) of one level; a SELECT TOP n here becomes a LIMIT n at its end.
        private string Range(List<Token> t, int from, int to)
        {
            var sb = new StringBuilder();
            string limit = null;
            for (int i = from; i < to; i++)
            {
                Token k = t[i];
                string text = k.Text;
                if (k.Kind == 's')
                {
                    text = Quote(k.StringValue);
                }
                else if (k.Kind == 'i')
                {
                    text = "\"" + k.Name.Replace("\"", "\"\"") + "\"";
                }
                else if (k.Kind == 'n' && text.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                {
                    text = "X'" + text.Substring(2) + (text.Length % 2 == 1 ? "0" : "") + "'";
                }
                else if (k.Kind == 'v')
                {
                    text = SystemVariable(k.Text);
                    if (text == null)
                    {
                        text = k.Text;
                        if (!Variables.Contains(k.Text, StringComparer.OrdinalIgnoreCase)) Variables.Add(k.Text);
                    }
                }
                else if (k.Is("+") && ((i > from && IsString(t[i - 1])) || (i + 1 < to && IsString(t[i + 1]))))
                {
                    text = "||";
                }
                else if (k.Is("TOP") && i > from && (t[i - 1].Is("SELECT") || t[i - 1].Is("DISTINCT") || t[i - 1].Is("ALL")) && i + 1 < to)
                {
                    if (t[i + 1].Is("("))
                    {
                        int c = Close(t, i + 1, to);
                        limit = Range(t, i + 2, c);
                        i = c;
                    }
                    else
                    {
                        limit = t[i + 1].Text;
                        i++;
                    }
                    if (i + 1 < to && t[i + 1].Is("PERCENT")) i++;
                    continue;
                }
                else if (k.Is("CURRENT_TIMESTAMP"))
                {
                    text = "datetime('now','localtime')";
                }
                else if (k.Is("(") )
                {
                    int c = Close(t, i, to);
                    text = "(" + Range(t, i + 1, c) + ")";
                    i = c;
                }
                else if (k.Kind == 'w' && i + 1 < to && t[i + 1].Is("("))
                {
                    int c = Close(t, i + 1, to);
                    string f = Function(k.Upper, t, i + 1, c);
                    if (f != null)
                    {
                        sb.Append(f).Append(' ');
                        i = c;
                        continue;
                    }
                }
                sb.Append(text).Append(' ');
            }
            if (limit != null) sb.Append("LIMIT ").Append(limit).Append(' ');
            return sb.ToString().TrimEnd();
        }

        private string SystemVariable(string name)
        {
            switch (name.ToUpperInvariant())
            {
                case "@@ROWCOUNT": return m_oSession.LastRowCount.ToString();
                case "@@TRANCOUNT": return m_oSession.TranCount.ToString();
                case "@@IDENTITY": return "last_insert_rowid()";
                case "@@ERROR": return "0";
                case "@@SPID": return m_oSession.Spid.ToString();
                case "@@SERVERNAME": return Quote(m_oSession.Server.Name);
                case "@@VERSION": return Quote("Microsoft SQL Server 2012 - 11.0.3000.0 (X64) stand in on SQLite " + SqliteVersion);
                case "@@LANGUAGE": return "'us_english'";
            }
            return null;
        }

        private static string SqliteVersion { get { return Mono.Data.Sqlite.SqliteConnection.SQLiteVersion; } }

        // The T-SQL functions that SQLite names otherwise or lacks; null leaves the call as it stands.
        private string Function(string name, List<Token> t, int open, int close)
        {
            List<string> a;
            switch (name)
            {
                case "ISNULL": return "IFNULL(" + string.Join(", ", Args(t, open, close)) + ")";
                case "LEN": case "DATALENGTH": return "LENGTH(" + string.Join(", ", Args(t, open, close)) + ")";
                case "SUBSTRING": return "SUBSTR(" + string.Join(", ", Args(t, open, close)) + ")";
                case "GETDATE": case "SYSDATETIME": return "datetime('now','localtime')";
                case "GETUTCDATE": case "SYSUTCDATETIME": return "datetime('now')";
                case "NEWID": return "lower(hex(randomblob(16)))";
                case "SCOPE_IDENTITY": case "IDENT_CURRENT": return "last_insert_rowid()";
                case "DB_NAME": return Quote(m_oSession.Database);
                case "DB_ID": return "(SELECT database_id FROM sys.databases WHERE name = " + Quote(m_oSession.Database) + ")";
                case "USER_NAME": case "SCHEMA_NAME": return "'dbo'";
                case "SUSER_NAME": case "SUSER_SNAME": return Quote(m_oSession.UserName);
                case "HOST_NAME": return Quote(m_oSession.HostName);
                case "APP_NAME": return Quote(m_oSession.AppName);
                case "PERMISSIONS": return "1";
                case "CHARINDEX":
                    a = Args(t, open, close);
                    if (a.Count == 2) return "INSTR(" + a[1] + ", " + a[0] + ")";
                    return null;
                case "LEFT":
                    a = Args(t, open, close);
                    return "SUBSTR(" + a[0] + ", 1, " + a[1] + ")";
                case "RIGHT":
                    a = Args(t, open, close);
                    return "SUBSTR(" + a[0] + ", -(" + a[1] + "))";
                case "CONVERT":
                    {
                        int comma = open + 1, depth = 0;
                        for (; comma < close; comma++)
                        {
                            if (t[comma].Is("(")) depth++;
                            else if (t[comma].Is(")")) depth--;
                            else if (t[comma].Is(",") && depth == 0) break;
                        }
                        string type = Range(t, open + 1, comma);
                        a = Args(t, comma, close);
                        return "CAST(" + a[0] + " AS " + type + ")";
                    }
                case "DATEADD":
                    a = Args(t, open, close);
                    return "datetime(" + a[2] + ", (" + a[1] + ") || ' " + DatePart(a[0]) + "')";
                case "DATEDIFF":
                    {
                        a = Args(t, open, close);
                        string p = DatePart(a[0]);
                        double per = p == "days" ? 1 : p == "hours" ? 24 : p == "minutes" ? 1440 : p == "seconds" ? 86400 : 0;
                        if (per > 0) return "CAST((julianday(" + a[2] + ") - julianday(" + a[1] + ")) * " + per + " AS INTEGER)";
                        if (p == "months") return "((strftime('%Y'," + a[2] + ") - strftime('%Y'," + a[1] + ")) * 12 + strftime('%m'," + a[2] + ") - strftime('%m'," + a[1] + "))";
                        return "(strftime('%Y'," + a[2] + ") - strftime('%Y'," + a[1] + "))";
                    }
                case "OBJECT_ID":
                    a = Args(t, open, close);
                    return "(SELECT object_id FROM sys.objects WHERE name = replace(replace(replace(replace(" + a[0] + ", '[dbo].', ''), 'dbo.', ''), '[', ''), ']', ''))";
                case "OBJECT_NAME":
                    a = Args(t, open, close);
                    return "(SELECT name FROM sys.objects WHERE object_id = (" + a[0] + "))";
                case "OBJECTPROPERTY":
                    a = Args(t, open, close);
                    return "(SELECT CASE " + a[1] + " WHEN 'IsMsShipped' THEN o_p.is_ms_shipped WHEN 'IsUserTable' THEN o_p.type = 'U' WHEN 'IsView' THEN o_p.type = 'V' WHEN 'IsProcedure' THEN o_p.type = 'P' WHEN 'IsTrigger' THEN o_p.type = 'TR' END FROM sys.objects o_p WHERE o_p.object_id = (" + a[0] + "))";
                case "INDEXPROPERTY":
                    a = Args(t, open, close);
                    return "(SELECT CASE " + a[2] + " WHEN 'IsClustered' THEN i_p.type = 1 WHEN 'IsUnique' THEN i_p.is_unique WHEN 'IsStatistics' THEN 0 END FROM sys.indexes i_p WHERE i_p.object_id = (" + a[0] + ") AND i_p.name = (" + a[1] + "))";
                case "GETINDEXCOLUMNS":
                    // the index-column list that the schema dump asks for: the columns of an index, in key order
                    a = Args(t, open, close);
                    return "(SELECT group_concat(name, ', ') FROM (SELECT c_i.name FROM sys.index_columns ic_i JOIN sys.columns c_i ON c_i.object_id = ic_i.object_id AND c_i.column_id = ic_i.column_id WHERE ic_i.object_id = (" + a[1] + ") AND ic_i.index_id = (" + a[2] + ") ORDER BY ic_i.key_ordinal))";
            }
            return null;
        }

        private static string DatePart(string part)
        {
            switch (part.Trim().ToLowerInvariant())
            {
                case "year": case "yy": case "yyyy": return "years";
                case "month": case "mm": case "m": return "months";
                case "day": case "dd": case "d": case "dayofyear": case "dy": case "y": return "days";
                case "hour": case "hh": return "hours";
                case "minute": case "mi": case "n": return "minutes";
                default: return "seconds";
            }
        }
    }
}
