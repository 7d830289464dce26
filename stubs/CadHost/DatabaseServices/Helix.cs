// Stand-in for the CAD system: a helix.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Helix : Curve
    {
    }
}
