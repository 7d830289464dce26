// Stand-in for the CAD system: how an image's alpha is used.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum TransparencyMode
    {
        TransparencyOff = 0,
        Transparency1Bit = 1,
        Transparency8Bit = 2,
    }
}
