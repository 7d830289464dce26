// Stand-in for the CAD system: a body of 3D geometry.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Body : Entity
    {
    }
}
