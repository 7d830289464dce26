// Stand-in for the CAD system: a fill of closed geometry (none here: solid fill).

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class Fill
    {
    }
}
