// Stand-in for the CAD system: the button that closed a task dialog.
namespace Autodesk.Windows
{
    public enum TaskDialogResult
    {
        Ok = 1,
        Cancel = 2,
        Yes = 6,
        No = 7
    }
}
