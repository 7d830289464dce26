// Stand-in for the CAD system: the host's helpers: the text and graphics screens (one command line
// here), wildcard matching of names, the undo's regeneration and its file helpers.
using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class CoreUtils
    {
        public static void TextScr()
        {
        }

        public static void GraphScr()
        {
        }

        public static void SetUndoRequiresRegen(Autodesk.AutoCAD.DatabaseServices.Database db)
        {
        }

        /// <summary>Matches the name against the patterns (separated by commas): * any characters, ? one,
        /// # a digit, @ a letter, [..] a set, ~ at the start of a pattern negates it. Case is ignored.</summary>
        public static bool WcMatch(string name, string pattern)
        {
            return pattern.Split(',').Any(p =>
            {
                bool not = p.StartsWith("~");
                string body = not ? p.Substring(1) : p;
                string regex = "^" + Regex.Replace(body, @"\[[^\]]*\]|.", m =>
                    m.Value.Length > 1 ? m.Value.Replace("[~", "[^") : m.Value == "*" ? ".*" : m.Value == "?" ? "." : m.Value == "#" ? "[0-9]" : m.Value == "@" ? "[A-Za-z]" : Regex.Escape(m.Value)) + "$";
                return Regex.IsMatch(name, regex, RegexOptions.IgnoreCase) != not;
            });
        }

        /// <summary>True when the two paths name the same file.</summary>
        public static bool AreFilesSame(string file1, string file2)
        {
            if (string.IsNullOrEmpty(file1) || string.IsNullOrEmpty(file2))
                return false;
            return string.Equals(Path.GetFullPath(file1), Path.GetFullPath(file2), StringComparison.OrdinalIgnoreCase);
        }
    }
}
