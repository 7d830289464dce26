// Stand-in for the CAD system's windows library: a task dialog's callback; true keeps the dialog open.
namespace Autodesk.Windows
{
    public delegate bool TaskDialogCallback(ActiveTaskDialog taskDialog, TaskDialogCallbackArgs args, object callbackData);
}
