// Stand-in for the CAD system: what a task dialog tells its callback.
namespace Autodesk.Windows
{
    public enum TaskDialogNotification
    {
        Created = 0,
        ButtonClicked = 2,
        VerificationClicked = 8
    }
}
