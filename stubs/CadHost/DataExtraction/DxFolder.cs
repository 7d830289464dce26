// Stand-in for the CAD system: a folder of drawings (see IDxFolder). Template record:
//   FOLDER <live 0|1> <subfolders 0|1> <pattern> <path>; its selected files follow as FOLDERFILE <path>.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxFolder : IDxFolder
    {
        public DxFolder(IDxFileReference folder, string wildcardPattern, bool includeSubFolders, bool usingWildcard, bool liveFolder)
        {
            Folder = folder;
            WildcardPattern = wildcardPattern;
            IncludeSubFolders = includeSubFolders;
            UsingWildcard = usingWildcard;
            LiveFolder = liveFolder;
        }

        public IDxFileReference Folder { get; }

        public List<IDxFileReference> SelectedFiles { get; } = new List<IDxFileReference>();

        /// <summary>The files that were in the folder and not selected when it was added.</summary>
        public List<IDxFileReference> UnSelectedFiles { get; } = new List<IDxFileReference>();

        public bool IncludeSubFolders { get; }

        public bool LiveFolder { get; }

        public bool UsingWildcard { get; }

        public string WildcardPattern { get; }

        public IEnumerator<FileInfo> GetEnumerator(string rootPath)
        {
            string folder = Folder.Resolve(rootPath);
            if (folder.Length == 0)
                return Enumerable.Empty<FileInfo>().GetEnumerator();
            var dir = new DirectoryInfo(folder);
            if (!dir.Exists)
                return Enumerable.Empty<FileInfo>().GetEnumerator();
            string pattern = UsingWildcard && !string.IsNullOrEmpty(WildcardPattern) ? WildcardPattern : "*.dwg";
            return dir.GetFiles("*", IncludeSubFolders ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly)
                .Where(f => Fits(f.Name, pattern)).OrderBy(f => f.FullName).ToList().GetEnumerator();
        }

        /// <summary>A file name against a pattern of * and ?, without regard to case.</summary>
        private static bool Fits(string name, string pattern)
        {
            string regex = "^" + System.Text.RegularExpressions.Regex.Escape(pattern).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            return System.Text.RegularExpressions.Regex.IsMatch(name, regex, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

        /// <summary>The drawings that an extraction reads from the folder.</summary>
        internal IEnumerable<string> Drawings(string rootPath)
        {
            if (LiveFolder)
            {
                IEnumerator<FileInfo> files = GetEnumerator(rootPath);
                while (files.MoveNext())
                    yield return files.Current.FullName;
            }
            else
                foreach (IDxFileReference file in SelectedFiles)
                    yield return file.Resolve(Folder.Resolve(rootPath));
        }
    }
}
