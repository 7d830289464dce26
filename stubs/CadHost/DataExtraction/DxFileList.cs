// Stand-in for the CAD system: an extraction's list of drawings and folders, in the order they were
// added, with the drawing that was current when the list was saved.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxFileList : IDxFileList
    {
        private readonly List<IDxFileReference> files = new List<IDxFileReference>();
        private readonly List<IDxFolder> folders = new List<IDxFolder>();

        public IDxFileReference[] Files => files.ToArray();

        public IDxFolder[] Folders => folders.ToArray();

        /// <summary>The drawing that was open when the list was saved (its selected objects are that drawing's).</summary>
        public DxFileReference CurrentFile { get; } = new DxFileReference("", "");

        public void AddFile(IDxFileReference file)
        {
            files.Add(file);
        }

        public void AddFolder(IDxFolder folder)
        {
            folders.Add(folder);
        }

        public void RemoveFile(IDxFileReference file)
        {
            files.Remove(file);
        }

        public void RemoveFolder(IDxFolder folder)
        {
            folders.Remove(folder);
        }
    }
}
