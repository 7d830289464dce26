// Stand-in for the CAD system's action recorder module: a base point (ACTBASEPOINT): at playback it becomes the last point.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class GetBasePointNode : Node, IGetPointNode
    {
        internal GetBasePointNode(Autodesk.AutoCAD.Geometry.Point3d value)
        {
            Value = value;
        }

        public Autodesk.AutoCAD.Geometry.Point3d Value { get; }

        /// <summary>A base point is where later relative points start: it is never relative itself.</summary>
        public bool Relative { get { return false; } set { } }

        public bool CanBeRelative => false;
    }
}
