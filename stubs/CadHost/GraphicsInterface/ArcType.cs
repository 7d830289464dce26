// Stand-in for the CAD system: how an arc is closed when it is drawn.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum ArcType
    {
        ArcSimple,
        ArcSector,
        ArcChord,
    }
}
