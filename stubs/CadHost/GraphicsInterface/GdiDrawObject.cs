// Stand-in for the CAD system: an object that draws itself on the device (none in the stand-in).

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class GdiDrawObject
    {
    }
}
