// Stand-in for the CAD system: a list of markers.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class IntPtrCollection : System.Collections.Generic.List<System.IntPtr>
    {
    }
}
