// Stand-in for the CAD system: a list of plane curves.

namespace Autodesk.AutoCAD.Geometry
{
    public class Curve2dCollection : System.Collections.ObjectModel.Collection<object>
    {
    }
}
