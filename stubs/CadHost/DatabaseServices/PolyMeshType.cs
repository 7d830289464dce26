// Stand-in for the CAD system: the kinds of polygon meshes.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PolyMeshType
    {
        SimpleMesh = 0,
        QuadSurfaceMesh = 5,
    }
}
