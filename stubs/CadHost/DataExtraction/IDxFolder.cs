// Stand-in for the CAD system: a folder of drawings in an extraction's drawing list. The stand-in's
// templates list drawings one by one, so its drawing lists hold no folders.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFolder
    {
        IEnumerable<IDxFileReference> SelectedFiles { get; }
    }
}
