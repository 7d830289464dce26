// Stand-in for the CAD system: a visual style of the drawing (its name and type; whether it shows 3D shading).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DBVisualStyle : DBObject
    {
        public string Name { get; internal set; }

        internal bool Is3d { get; set; }

        public VisualStyleType Type { get; set; } = VisualStyleType.Wireframe2D;
    }
}
