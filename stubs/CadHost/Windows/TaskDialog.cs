// Stand-in for the CAD system: its ActiveX task dialog class. Plug-ins name it (part 021 aliases it)
// and call none of its members; the task dialogs that they show are Autodesk.Windows.TaskDialog.
namespace Autodesk.AutoCAD.Windows
{
    public sealed class TaskDialog
    {
        private TaskDialog()
        {
        }
    }
}
