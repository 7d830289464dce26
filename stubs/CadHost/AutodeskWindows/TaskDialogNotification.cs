// Stand-in for the CAD system's windows library: what a task dialog tells its callback.
namespace Autodesk.Windows
{
    public enum TaskDialogNotification
    {
        ButtonClicked = 2
    }
}
