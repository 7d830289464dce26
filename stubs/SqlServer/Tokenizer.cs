// Stands in for the SQL Server database server: splits T-SQL text into tokens.
using System.Collections.Generic;

namespace SqlServer
{
    internal static class Tokenizer
    {
        public static List<Token> Tokenize(string sql)
        {
            var list = new List<Token>();
            int i = 0, n = sql.Length;
            while (i < n)
            {
                char c = sql[i];
                int s = i;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < n && sql[i + 1] == '-')
                {
                    while (i < n && sql[i] != '\n') i++;
                    continue;
                }
                // An unclosed block comment silently swallows the rest of the batch here, whereas
                // SQL Server raises error 113 for a missing end comment mark.
                if (c == '/' && i + 1 < n && sql[i + 1] == '*')
                {
                    int depth = 0;
                    do
                    {
                        if (sql[i] == '/' && i + 1 < n && sql[i + 1] == '*') { depth++; i += 2; }
                        else if (sql[i] == '*' && i + 1 < n && sql[i + 1] == '/') { depth--; i += 2; }
                        else i++;
                    } while (i < n && depth > 0);
                    continue;
                }
                bool isString = c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && sql[i + 1] == '\'');
                if (isString || c == '[' || c == '"')
                {
                    char close = isString ? '\'' : c == '[' ? ']' : '"';
                    i = c == 'N' || c == 'n' ? i + 2 : i + 1;
                    // a doubled closing character stands for itself
                    while (i < n && (sql[i] != close || (i + 1 < n && sql[i + 1] == close)))
                    {
                        i += sql[i] == close ? 2 : 1;
                    }
                    if (i >= n) throw new SqlError(105, "Unclosed quotation mark after the character string '" + sql.Substring(s) + "'.");
                    i++;
                    list.Add(new Token(isString ? 's' : 'i', sql.Substring(s, i - s), s, i));
                    continue;
                }
                if (c == '@')
                {
                    i++;
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '#' || sql[i] == '$')) i++;
                    list.Add(new Token('v', sql.Substring(s, i - s), s, i));
                    continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(sql[i + 1])))
                {
                    if (c == '0' && i + 1 < n && (sql[i + 1] == 'x' || sql[i + 1] == 'X'))
                    {
                        i += 2;
                        while (i < n && System.Uri.IsHexDigit(sql[i])) i++;
                    }
                    else
                    {
                        while (i < n && (char.IsDigit(sql[i]) || sql[i] == '.')) i++;
                        if (i < n && (sql[i] == 'e' || sql[i] == 'E') && i + 1 < n && (char.IsDigit(sql[i + 1]) || sql[i + 1] == '-' || sql[i + 1] == '+'))
                        {
                            i += 2;
                            while (i < n && char.IsDigit(sql[i])) i++;
                        }
                    }
                    list.Add(new Token('n', sql.Substring(s, i - s), s, i));
                    continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '#')
                {
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '#' || sql[i] == '$')) i++;
                    list.Add(new Token('w', sql.Substring(s, i - s), s, i));
                    continue;
                }
                if (i + 1 < n)
                {
                    string two = sql.Substring(i, 2);
                    if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "!<" || two == "!>" || two == "||")
                    {
                        list.Add(new Token('p', two, i, i + 2));
                        i += 2;
                        continue;
                    }
                }
                list.Add(new Token('p', c.ToString(), i, i + 1));
                i++;
            }
            return list;
        }
    }
}
