/*
 * Compares two paths as plain strings, ignoring case with ordinal rules.
 */
using System;

namespace CollaborationUtils
{
    public class PathUtils
    {
        public static bool ArePathsEqual(string path1, string path2)
            => string.Equals(path1, path2, StringComparison.OrdinalIgnoreCase);
    }
}
