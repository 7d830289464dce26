// Stand-in for the CAD system: the origin of an image's rows.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum ImageOrg
    {
        kBitmap = 0,
        kFlipped = 1,
    }
}
