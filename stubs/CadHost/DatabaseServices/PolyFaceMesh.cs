// Stand-in for the CAD system: a mesh of faces.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class PolyFaceMesh : Entity
    {
    }
}
