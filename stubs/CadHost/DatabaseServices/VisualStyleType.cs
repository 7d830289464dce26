// Stand-in for the CAD system: the kinds of visual styles.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum VisualStyleType
    {
        Flat = 0,
        Wireframe2D = 4,
        Wireframe3D = 5,
        Hidden = 6,
    }
}
