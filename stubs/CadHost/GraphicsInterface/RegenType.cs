// Stand-in for the CAD system: what a drawing is regenerated for.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum RegenType
    {
        StandardDisplay = 2,
        HideOrShadeCommand = 3,
        ShadedDisplay = 4,
    }
}
