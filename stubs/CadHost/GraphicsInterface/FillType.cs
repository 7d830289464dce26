// Stand-in for the CAD system: whether closed geometry is filled.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum FillType
    {
        FillAlways = 1,
        FillNever = 2,
    }
}
