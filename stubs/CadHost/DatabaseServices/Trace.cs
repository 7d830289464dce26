// Stand-in for the CAD system: a trace (a wide line segment).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Trace : Entity
    {
    }
}
