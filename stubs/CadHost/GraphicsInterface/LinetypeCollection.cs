// Stand-in for the CAD system: a list of line patterns.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class LinetypeCollection : System.Collections.Generic.List<Linetype>
    {
    }
}
