// Stands in for the SQL Server database server: one parsed T-SQL statement: a plain statement, a BEGIN...END
// block, or an IF with its condition.
using System.Collections.Generic;

namespace SqlServer
{
    internal class Statement
    {
        // "SQL", "BLOCK", "IF"
        public string Kind;
        public List<Token> Tokens = new List<Token>();
        public List<Statement> Body = new List<Statement>();
        public Statement Else;
        // the statement's own text, for CREATE PROCEDURE
        public string Text;

        public string First { get { return Tokens.Count > 0 && Tokens[0].Kind == 'w' ? Tokens[0].Upper : ""; } }

        public string Word(int i) { return i < Tokens.Count && Tokens[i].Kind == 'w' ? Tokens[i].Upper : ""; }
    }
}
