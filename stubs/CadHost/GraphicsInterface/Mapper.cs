// Stand-in for the CAD system: how a material is mapped onto geometry (the default mapping).

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class Mapper
    {
    }
}
