// Stand-in for the CAD system: its zip library, on System.IO.Compression. An entry is named by the file's
// path without its root, as the callers look it up.
using System.IO;
using System.IO.Compression;

namespace Autodesk.AutoCAD.AcZipInterface
{
    public class ZipInterface
    {
        private readonly string m_zipFile;

        public ZipInterface(string zipFile)
        {
            m_zipFile = zipFile;
        }

        public void addFileToZip(string file)
        {
            using (ZipArchive zip = ZipFile.Open(m_zipFile, ZipArchiveMode.Update))
            {
                string name = EntryName(file);
                zip.GetEntry(name)?.Delete();
                zip.CreateEntryFromFile(file, name);
            }
        }

        /// <summary>Writes the entry below the folder (overwrite non-zero replaces a file there); 0 when done, 1 when the zip has no such entry.</summary>
        public int unzipFile(string entry, string folder, int overwrite)
        {
            using (ZipArchive zip = ZipFile.OpenRead(m_zipFile))
            {
                ZipArchiveEntry found = zip.GetEntry(EntryName(entry));
                if (found == null)
                    return 1;
                string target = Path.Combine(folder, EntryName(entry));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                found.ExtractToFile(target, overwrite != 0);
                return 0;
            }
        }

        private static string EntryName(string file)
        {
            return file.Substring(Path.GetPathRoot(file).Length).Replace('\\', '/');
        }
    }
}
