// Stands in for the SQL Server database server: splits a T-SQL batch into statements. T-SQL needs no
// semicolons, so a statement ends where a word that starts another one stands outside parentheses.
using System;
using System.Collections.Generic;

namespace SqlServer
{
    internal class Parser
    {
        /// <summary>
        /// WHILE, PRINT, MERGE and TRUNCATE are not listed, so a statement opening with one of them
        /// runs on into the statement before it, while SQL Server parses each as its own statement.
        /// </summary>
        private static readonly HashSet<string> s_oStarts = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "IF", "ELSE", "BEGIN", "END", "DECLARE",
            "SET", "EXEC", "EXECUTE", "RETURN", "USE", "BACKUP", "RESTORE", "COMMIT", "ROLLBACK", "GO", "DBCC", "WITH"
        };

        private readonly List<Token> m_oTokens;
        private readonly string m_strSql;
        private int m_iPos;

        public Parser(string sql)
        {
            m_strSql = sql;
            m_oTokens = Tokenizer.Tokenize(sql);
        }

        public List<Statement> ParseAll()
        {
            var list = new List<Statement>();
            while (true)
            {
                Statement s = Next();
                if (s == null) return list;
                list.Add(s);
            }
        }

        private Token Peek { get { return m_iPos < m_oTokens.Count ? m_oTokens[m_iPos] : null; } }

        private Statement Next()
        {
            while (Peek != null && (Peek.Is(";") || Peek.Is("GO"))) m_iPos++;
            Token t = Peek;
            if (t == null) return null;
            if (t.Is("END") || t.Is("ELSE")) return null;
            if (t.Is("BEGIN"))
            {
                Token n = m_iPos + 1 < m_oTokens.Count ? m_oTokens[m_iPos + 1] : null;
                if (n == null || !(n.Is("TRAN") || n.Is("TRANSACTION") || n.Is("DISTRIBUTED")))
                {
                    m_iPos++;
                    // BEGIN TRY and BEGIN CATCH are refused with error 102, unlike SQL Server,
                    // which runs TRY...CATCH blocks.
                    if (n != null && (n.Is("TRY") || n.Is("CATCH"))) throw new SqlError(102, "Incorrect syntax near '" + n.Text + "'.");
                    var block = new Statement { Kind = "BLOCK" };
                    for (Statement s = Next(); s != null; s = Next()) block.Body.Add(s);
                    if (Peek == null || !Peek.Is("END")) throw new SqlError(102, "Incorrect syntax near 'BEGIN'. A BEGIN has no END.");
                    m_iPos++;
                    return block;
                }
            }
            if (t.Is("IF"))
            {
                var s = new Statement { Kind = t.Upper };
                m_iPos++;
                s.Tokens = Simple(t.Upper).Tokens;
                if (s.Tokens.Count == 0) throw new SqlError(102, "Incorrect syntax near '" + t.Text + "'.");
                Statement body = Next();
                if (body == null) throw new SqlError(102, "Incorrect syntax near '" + t.Text + "'.");
                s.Body.Add(body);
                while (Peek != null && Peek.Is(";")) m_iPos++;
                if (Peek != null && Peek.Is("ELSE"))
                {
                    m_iPos++;
                    s.Else = Next();
                }
                return s;
            }
            int start = m_iPos;
            Statement st = Simple(null);
            st.Text = m_strSql.Substring(m_oTokens[start].Start, m_oTokens[m_iPos - 1].End - m_oTokens[start].Start);
            return st;
        }

        private static bool IsModule(List<Token> tokens)
        {
            Token k = tokens[1];
            return tokens[0].Is("CREATE") && (k.Is("PROC") || k.Is("PROCEDURE") || k.Is("FUNCTION") || k.Is("TRIGGER"));
        }

        // Gathers the tokens of one plain statement (or of an IF condition when ifWord is set).
        private Statement Simple(string ifWord)
        {
            var s = new Statement { Kind = "SQL" };
            int depth = 0, caseDepth = 0;
            bool innerDml = false;
            while (Peek != null)
            {
                Token t = Peek;
                if (depth == 0 && t.Is(";")) { m_iPos++; break; }
                if (depth == 0 && caseDepth == 0 && t.Kind == 'w' && s.Tokens.Count > 0 && s_oStarts.Contains(t.Text) && IsBoundary(s, t, ifWord, ref innerDml)) break;
                if (t.Is("(")) depth++;
                else if (t.Is(")")) depth--;
                else if (t.Is("CASE")) caseDepth++;
                else if (t.Is("END") && caseDepth > 0) caseDepth--;
                s.Tokens.Add(t);
                m_iPos++;
                // A CREATE PROCEDURE, FUNCTION or TRIGGER is accepted anywhere in the batch, while
                // SQL Server gives error 111 unless it is the first statement.
                if (s.Tokens.Count == 2 && IsModule(s.Tokens))
                {
                    // CREATE PROCEDURE and its kind take the rest of the batch.
                    while (Peek != null && !Peek.Is("GO")) { s.Tokens.Add(Peek); m_iPos++; }
                    break;
                }
            }
            return s;
        }

        private bool IsBoundary(Statement s, Token t, string ifWord, ref bool innerDml)
        {
            if (ifWord != null) return true;
            string first = s.Tokens[0].Upper;
            Token prev = s.Tokens[s.Tokens.Count - 1];
            string word = t.Upper;
            if (prev.Is("ON") && first != "SET" && (word == "DELETE" || word == "UPDATE")) return false;
            if (prev.Is("WITH") || prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT") || prev.Is("AS") || prev.Is("OR")) return false;
            if (word == "SET" && (prev.Is("DELETE") || prev.Is("UPDATE"))) return false;
            if (word == "WITH") return false;
            bool values = first == "INSERT" && s.Tokens.Exists(x => x.Is("VALUES"));
            if (!innerDml && ((first == "INSERT" && !values && (word == "SELECT" || word == "EXEC" || word == "EXECUTE")) || (first == "WITH" && (word == "SELECT" || word == "INSERT" || word == "UPDATE" || word == "DELETE"))))
            {
                innerDml = true;
                return false;
            }
            if (first == "UPDATE" && word == "SET" && !innerDml) { innerDml = true; return false; }
            if (first == "ALTER" && (word == "ADD" || word == "DROP" || word == "ALTER" || word == "SET")) return false;
            if ((first == "BACKUP" || first == "RESTORE") && word == "DATABASE") return false;
            return true;
        }
    }
}
