/*
 * Holds file helpers for the zip comparison: an MD5 equality test for two files and extraction of
 * a zip archive into a folder. isMd5Same reads each file fully into memory, hashes it and compares
 * the hashes byte by byte. UnZipToFolder writes only file entries, strips drive prefixes, and
 * skips any entry that would land outside the target folder.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;


namespace Autodesk.AutoCAD.ADMigrator
{
    class FileUtil
    {

        internal static bool isMd5Same(string fileName1, string fileName2)
        {
            byte[] fileByte1 = GetMD5ForFile(fileName1);
            byte[] fileByte2 = GetMD5ForFile(fileName2);
            if (fileByte1.Length != fileByte2.Length)
            {
                return false;
            }
            for (int i = 0; i < fileByte1.Length; i++)
            {
                if (fileByte1[i] != fileByte2[i])
                {
                    return false;
                }
            }
            return true;
        }

        internal static byte[] GetMD5ForFile(string fileName)
        {
            byte[] val;
            using (MD5 md5 = MD5.Create())
            {
                val = md5.ComputeHash(File.ReadAllBytes(fileName));
            }
            return val;
        }
        /// <summary>
        /// Entry names are lowercased and use backslashes. Names that end in a backslash are
        /// directory entries and are skipped, because the directories are created on demand for the
        /// files.
        /// </summary>
        internal static void UnZipToFolder(string zipPath, string extractPath)
        {
            string extractRoot = Path.GetFullPath(extractPath);
            if (!extractRoot.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal))
            {
                // The trailing separator keeps the prefix check exact. Without it, a root like
                // c:\tmp\x would also accept c:\tmp\x2\file.
                extractRoot += Path.DirectorySeparatorChar;
            }
            using (ZipArchive archive = ZipFile.OpenRead(zipPath))
            {
                foreach (ZipArchiveEntry entry in archive.Entries)
                {
                    string path = entry.FullName.ToLower().Replace('/', '\\');
                    if (!path.EndsWith(@"\", StringComparison.Ordinal))
                    {
                        if (isStartWithDisk(path))
                        {
                            // For example, "c:\dir\a.txt" becomes "dir\a.txt", so it is placed
                            // under the extract folder.
                            path = path.Substring(3);
                        }
                        string unzipFileName = Path.GetFullPath(Path.Combine(extractPath, path));
                        // Entries whose resolved path climbs out through ".." segments fail this
                        // prefix test and are not extracted.
                        if (!unzipFileName.StartsWith(extractRoot, StringComparison.OrdinalIgnoreCase))
                        {
                            continue;
                        }
                        string pathAllDir = Path.GetDirectoryName(unzipFileName);
                        if (!Directory.Exists(pathAllDir))
                        {
                            Directory.CreateDirectory(pathAllDir);
                        }
                        // This overload does not overwrite. Two entries that map to the same path,
                        // for example names that differ only in case before lowercasing, make the
                        // second extraction throw.
                        entry.ExtractToFile(unzipFileName);
                    }
                }
            }
        }

        /// <summary>
        /// True when the characters at positions 1 and 2 are ":\". For example, "d:\x" matches but
        /// "dir\x" does not.
        /// </summary>
        private static bool isStartWithDisk(string filename)
        {
            return filename.Length >= 3 && filename.ToLower().Substring(1, 2) == ":\\";
        }
    }
}
