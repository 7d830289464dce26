// Stand-in for the CAD system: its file helpers.
using System;
using System.IO;

namespace Autodesk.AutoCAD.Internal
{
    public static class CoreUtils
    {
        /// <summary>True when the two paths name the same file.</summary>
        public static bool AreFilesSame(string file1, string file2)
        {
            if (string.IsNullOrEmpty(file1) || string.IsNullOrEmpty(file2))
                return false;
            return string.Equals(Path.GetFullPath(file1), Path.GetFullPath(file2), StringComparison.OrdinalIgnoreCase);
        }
    }
}
