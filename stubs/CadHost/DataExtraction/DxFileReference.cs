// Stand-in for the CAD system: a drawing named in a template: held relative to the template's folder when
// it lies there or below, else by its full path; as a string, its full path.
using System;
using System.IO;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxFileReference : IDxFileReference
    {
        private string path;

        public DxFileReference(string rootPath, string filePath)
        {
            Set(rootPath, filePath);
        }

        /// <summary>Points the reference at another file (an empty one names none).</summary>
        public void Set(string rootPath, string filePath)
        {
            RootPath = rootPath ?? "";
            path = "";
            if (string.IsNullOrEmpty(filePath))
                return;
            string full = Path.GetFullPath(Path.Combine(RootPath, filePath));
            string root = RootPath.Length == 0 ? "" : Path.GetFullPath(RootPath).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            path = root.Length > 1 && full.StartsWith(root, StringComparison.OrdinalIgnoreCase) ? full.Substring(root.Length) : full;
        }

        /// <summary>The folder that the reference was made from.</summary>
        internal string RootPath { get; private set; }

        public string Resolve(string rootPath)
        {
            if (path.Length == 0)
                return "";
            foreach (string root in new[] { rootPath ?? "", RootPath })
            {
                string full = Path.GetFullPath(Path.Combine(root, path));
                if (File.Exists(full) || Directory.Exists(full))
                    return full;
            }
            return "";
        }

        /// <summary>The full path that the reference names, whether or not the file is there.</summary>
        internal string FullPath(string rootPath)
        {
            return path.Length == 0 ? "" : Path.GetFullPath(Path.Combine(rootPath ?? "", path));
        }

        /// <summary>The reference as the template holds it (relative to the root that it was made from when the
        /// file lies there or below).</summary>
        internal string Held => path;

        /// <summary>The full path of the file that the reference names (the wizard compares it with the files it finds).</summary>
        public override string ToString()
        {
            return FullPath(RootPath);
        }
    }
}
