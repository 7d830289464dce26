// Stand-in for the CAD system: a property of highlighted geometry.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum HighlightProperty
    {
        Color = 0,
        LineWeight = 1,
    }
}
