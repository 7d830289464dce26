// Stand-in for the CAD system: a list of directions.
using System.Collections.ObjectModel;
namespace Autodesk.AutoCAD.Geometry
{
    public class Vector3dCollection : Collection<Vector3d>
    {
    }
}
