// Stand-in for the CAD system: a visual style.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DBVisualStyle : DBObject
    {
        public VisualStyleType Type { get; set; } = VisualStyleType.Wireframe2D;
    }
}
