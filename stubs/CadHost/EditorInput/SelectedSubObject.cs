// Stand-in for the CAD system: a part of an entity in a selection set (the stand-in picks whole entities).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectedSubObject
    {
        public FullSubentityPath FullSubentityPath { get; }
    }
}
