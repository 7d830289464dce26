// Stand-in for the CAD system: a task dialog's callback; true keeps the dialog open.
namespace Autodesk.Windows
{
    public delegate bool TaskDialogCallback(ActiveTaskDialog taskDialog, TaskDialogCallbackArgs args, object callbackData);
}
