// Stand-in for the CAD system: the cursor of a point prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public enum CursorType
    {
        RubberBand = 1,
    }
}
