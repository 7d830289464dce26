// Stands in for the SQL Server database server: one lexical token of a T-SQL batch.
namespace SqlServer
{
    internal class Token
    {
        // 'w' word, 'i' quoted identifier, 's' string, 'n' number, 'v' variable, 'p' punctuation
        public char Kind;
        public string Text;
        public int Start;
        public int End;

        public Token(char kind, string text, int start, int end)
        {
            Kind = kind; Text = text; Start = start; End = end;
        }

        public bool Is(string word)
        {
            return (Kind == 'w' || Kind == 'p') && string.Equals(Text, word, System.StringComparison.OrdinalIgnoreCase);
        }

        public string Upper { get { return Kind == 'w' ? Text.ToUpperInvariant() : Text; } }

        // The name a word or quoted identifier stands for.
        public string Name
        {
            get
            {
                if (Kind == 'i')
                {
                    return Text[0] == '[' ? Text.Substring(1, Text.Length - 2).Replace("]]", "]") : Text.Substring(1, Text.Length - 2).Replace("\"\"", "\"");
                }
                return Text;
            }
        }

        // The value of a string literal, N'...' or '...'.
        public string StringValue
        {
            get
            {
                string t = Text[0] == 'N' || Text[0] == 'n' ? Text.Substring(1) : Text;
                return t.Substring(1, t.Length - 2).Replace("''", "'");
            }
        }

        public override string ToString() { return Text; }
    }
}
