// Stand-in for the CAD system: a list of numbers.
using System.Collections.ObjectModel;
namespace Autodesk.AutoCAD.Geometry
{
    public class DoubleCollection : Collection<double>
    {
    }
}
