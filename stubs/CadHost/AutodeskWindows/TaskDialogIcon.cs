// Stand-in for the CAD system: a task dialog's main icon (the stand-in's dialog shows none).
namespace Autodesk.Windows
{
    public enum TaskDialogIcon
    {
        None = 0,
        Information = 3,
    }
}
