// Stand-in for the CAD system: a folder of drawings in an extraction's drawing list: the drawings in
// it (and its subfolders) that fit its pattern; a live folder takes whatever it holds at extraction,
// another the files selected when it was added.
using System.Collections.Generic;
using System.IO;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFolder
    {
        IDxFileReference Folder { get; }

        List<IDxFileReference> SelectedFiles { get; }

        bool IncludeSubFolders { get; }

        bool LiveFolder { get; }

        bool UsingWildcard { get; }

        string WildcardPattern { get; }

        /// <summary>The files of the folder that fit the pattern, the folder resolved from rootPath.</summary>
        IEnumerator<FileInfo> GetEnumerator(string rootPath);
    }
}
