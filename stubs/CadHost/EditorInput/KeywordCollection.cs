// Stand-in for the CAD system: the keywords of a prompt and the one an empty answer takes.
using System;
using System.Linq;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class KeywordCollection
    {
        private readonly string[] keywords;

        internal KeywordCollection(string globalKeywords)
        {
            keywords = (globalKeywords ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public string Default { get; set; }

        /// <summary>The keyword typed in full or by a start that fits no other, in any case; null when none fits.</summary>
        internal string Match(string answer)
        {
            string exact = keywords.FirstOrDefault(k => k.Equals(answer, StringComparison.OrdinalIgnoreCase));
            if (exact != null)
                return exact;
            var starts = keywords.Where(k => k.StartsWith(answer, StringComparison.OrdinalIgnoreCase)).ToList();
            return starts.Count == 1 ? starts[0] : null;
        }
    }
}
