// Stand-in for the CAD system: the kinds of undo boundaries.
namespace Autodesk.AutoCAD.Internal
{
    public enum UndoBoundaryEnum
    {
        Control = 0,
        Mark = 1
    }
}
