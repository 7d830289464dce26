// Stand-in for the CAD system: the point prompt of a drag.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class JigPromptPointOptions
    {
        public string Message { get; set; }

        public Point3d BasePoint { get; set; }

        public bool UseBasePoint { get; set; }

        public CursorType Cursor { get; set; }

        public UserInputControls UserInputControls { get; set; }
    }
}
