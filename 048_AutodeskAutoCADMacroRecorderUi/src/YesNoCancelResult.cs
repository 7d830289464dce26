/*
 * Three-way answer values for a yes, no or cancel prompt.
 */
namespace Autodesk.AutoCAD.MacroRecorderUi
{
    public enum YesNoCancelResult
    {
        Yes,
        No,
        Cancel
    }
}
