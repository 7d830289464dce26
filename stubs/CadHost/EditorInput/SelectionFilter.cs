// Stand-in for the CAD system: a filter of a selection by DXF values; the stand-in's selections take
// what is picked.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionFilter
    {
        public SelectionFilter(TypedValue[] value)
        {
        }
    }
}
