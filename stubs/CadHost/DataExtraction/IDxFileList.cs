// Stand-in for the CAD system: the drawings (and folders of drawings) that an extraction reads.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFileList
    {
        IEnumerable<IDxFileReference> Files { get; }

        IEnumerable<IDxFolder> Folders { get; }

        void AddFile(IDxFileReference file);
    }
}
