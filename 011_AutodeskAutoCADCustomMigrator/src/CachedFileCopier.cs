using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Copies the files that a migration takes along.
    /// </summary>
    public static class CachedFileCopier
    {
        /// <summary>
        /// Copies source to destination, making the destination's folder where it is missing; with
        /// verify, a copy whose bytes differ from the source throws.
        /// </summary>
        public static void Copy(string source, string destination, bool overwrite, bool verify = false)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(destination)));
            File.Copy(source, destination, overwrite);
            if (verify && !File.ReadAllBytes(source).SequenceEqual(File.ReadAllBytes(destination)))
                throw new IOException("The copy of " + source + " differs from it: " + destination);
        }
    }
}
