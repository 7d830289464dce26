// Stand-in for the CAD system: an extraction's list of drawings, in the order they were added.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxFileList : IDxFileList
    {
        private readonly List<IDxFileReference> files = new List<IDxFileReference>();

        public IEnumerable<IDxFileReference> Files => files;

        public IEnumerable<IDxFolder> Folders { get; } = new List<IDxFolder>();

        public void AddFile(IDxFileReference file)
        {
            files.Add(file);
        }
    }
}
