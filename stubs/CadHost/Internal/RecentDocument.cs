// Stand-in for the CAD system: the host's list of recently opened drawings (the drawings opened in this
// session, newest first).
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Internal
{
    public sealed class RecentDocument
    {
        private static readonly List<string> recent = new List<string>();

        private RecentDocument(string path)
        {
            Path = path;
        }

        public string Path { get; }

        /// <summary>The entry of the drawing, or null when it isn't in the list.</summary>
        public static RecentDocument FromPath(string path)
        {
            string found = recent.Find(p => string.Equals(p, System.IO.Path.GetFullPath(path), StringComparison.OrdinalIgnoreCase));
            return found == null ? null : new RecentDocument(found);
        }

        internal static void Opened(string path)
        {
            string full = System.IO.Path.GetFullPath(path);
            recent.RemoveAll(p => string.Equals(p, full, StringComparison.OrdinalIgnoreCase));
            recent.Insert(0, full);
        }
    }
}
