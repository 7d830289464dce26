// Stand-in for the CAD system: a 2D polyline of the older kind.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Polyline2d : Curve
    {
    }
}
