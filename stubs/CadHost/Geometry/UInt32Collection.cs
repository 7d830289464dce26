// Stand-in for the CAD system: a list of unsigned integers.
using System.Collections.ObjectModel;
namespace Autodesk.AutoCAD.Geometry
{
    public class UInt32Collection : Collection<uint>
    {
    }
}
