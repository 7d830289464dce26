// Stands in for the SQL Server database server: rewrites the T-SQL forms that the callers send into SQLite's
// (TOP n, [dbo]., N'...', table hints, the catalog functions, ...).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServer
{
    internal class Rewriter
    {
        /// <summary>
        /// Only these three hints make a WITH (...) list get read, and then the whole list is
        /// dropped, so any other hint in it has no effect. A list without any of these three
        /// reaches SQLite as written. SERIALIZABLE counts as a shared lock here.
        /// </summary>
        private static readonly HashSet<string> s_oHints = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "XLOCK", "SERIALIZABLE", "NOWAIT"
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

        // Statement-level changes: names, hints and the T-SQL statement forms SQLite lacks.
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
                // WITH (XLOCK, NOWAIT) after a table.
                int hintStart = k.Is("WITH") && i + 1 < input.Count && input[i + 1].Is("(") ? i + 2 : -1;
                if (hintStart > 0 && hintStart < input.Count && input[hintStart].Kind == 'w' && s_oHints.Contains(input[hintStart].Text))
                {
                    int j = hintStart;
                    bool exclusive = false, shared = false, nowait = false;
                    for (; j < input.Count && !input[j].Is(")"); j++)
                    {
                        string h = input[j].Upper;
                        if (h == "XLOCK") exclusive = true;
                        if (h == "SERIALIZABLE") shared = true;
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
                t.Add(k);
            }
            if (t.Count > 4 && t[0].Is("ALTER") && t[1].Is("TABLE") && t[3].Is("ADD") && !t[4].Is("COLUMN") && !t[4].Is("CONSTRAINT"))
            {
                t.Insert(4, new Token('w', "COLUMN", 0, 0));
            }
            return t;
        }

        private static bool IsClauseWord(Token t)
        {
            return t.Is("FROM") || t.Is("JOIN") || t.Is("UPDATE") || t.Is("INTO") || t.Is("DELETE");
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
                    continue;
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
                case "@@SPID": return m_oSession.Spid.ToString();
                // @@VERSION is a fixed text here, not the running server's build.
                case "@@VERSION": return Quote("Microsoft SQL Server 2012 - 11.0.3000.0 (X64) stand in on SQLite " + SqliteVersion);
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
                case "DB_NAME": return Quote(m_oSession.Database);
                // Here SCHEMA_NAME ignores its argument and PERMISSIONS always gives 1.
                // OBJECTPROPERTY answers only IsMsShipped, INDEXPROPERTY gives 0 for IsStatistics,
                // and other properties give NULL, while SQL Server looks each one up.
                case "SCHEMA_NAME": return "'dbo'";
                case "PERMISSIONS": return "1";
                case "OBJECT_NAME":
                    a = Args(t, open, close);
                    return "(SELECT name FROM sys.objects WHERE object_id = (" + a[0] + "))";
                case "OBJECTPROPERTY":
                    a = Args(t, open, close);
                    return "(SELECT CASE " + a[1] + " WHEN 'IsMsShipped' THEN o_p.is_ms_shipped END FROM sys.objects o_p WHERE o_p.object_id = (" + a[0] + "))";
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
    }
}
