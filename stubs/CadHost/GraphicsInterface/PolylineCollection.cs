// Stand-in for the CAD system: a list of graphics polylines.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class PolylineCollection : System.Collections.Generic.List<Polyline>
    {
    }
}
