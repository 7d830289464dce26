// Stand-in for the CAD system: how drawn geometry is selected.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    [System.Flags]
    public enum SelectionFlags
    {
        NoSelectionFlags = 0,
        SelectionIgnore = 1,
    }
}
