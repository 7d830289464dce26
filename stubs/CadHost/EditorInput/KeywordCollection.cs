// Stand-in for the CAD system: the keywords of a prompt and the one an empty answer takes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class KeywordCollection : IEnumerable
    {
        private readonly List<Keyword> keywords = new List<Keyword>();

        internal KeywordCollection(string globalKeywords)
        {
            foreach (string k in (globalKeywords ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                Add(k);
        }

        public string Default { get; set; }

        public int Count => keywords.Count;

        public void Add(string globalName)
        {
            Add(globalName, globalName, globalName);
        }

        public void Add(string globalName, string localName)
        {
            Add(globalName, localName, localName);
        }

        public void Add(string globalName, string localName, string displayName)
        {
            keywords.Add(new Keyword(globalName, localName, displayName));
        }

        public void Clear()
        {
            keywords.Clear();
        }

        /// <summary>The global name of the keyword that the answer names (its global or local name, its capitals, or
        /// the start of one alone); null for none.</summary>
        internal string Match(string answer)
        {
            var enabled = keywords.Where(k => k.Enabled).ToList();
            // A keyword is named in full or by its capital letters ("X" for eXit).
            Keyword exact = enabled.FirstOrDefault(k => k.GlobalName.Equals(answer, StringComparison.OrdinalIgnoreCase) || k.LocalName.Equals(answer, StringComparison.OrdinalIgnoreCase)
                || new string(k.LocalName.Where(char.IsUpper).ToArray()).Equals(answer, StringComparison.OrdinalIgnoreCase));
            if (exact != null)
                return exact.GlobalName;
            var starts = enabled.Where(k => k.LocalName.StartsWith(answer, StringComparison.OrdinalIgnoreCase)).ToList();
            return answer.Length > 0 && starts.Count == 1 ? starts[0].GlobalName : null;
        }

        public IEnumerator GetEnumerator()
        {
            return keywords.GetEnumerator();
        }
    }
}
