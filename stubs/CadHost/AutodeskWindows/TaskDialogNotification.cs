// Stand-in for the CAD system: the events of a task dialog that its callback hears.
namespace Autodesk.Windows
{
    public enum TaskDialogNotification
    {
        Created = 0,
        ButtonClicked = 2,
        VerificationClicked = 8,
        HyperlinkClicked = 3,
    }
}
