// Stand-in for the CAD system: the common buttons of a task dialog (OK has the id 1).
namespace Autodesk.Windows
{
    [System.Flags]
    public enum TaskDialogCommonButtons
    {
        None = 0,
        Ok = 1,
    }
}
