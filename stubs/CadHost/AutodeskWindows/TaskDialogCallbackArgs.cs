// Stand-in for the CAD system's windows library: a task dialog's notification and the button clicked.
namespace Autodesk.Windows
{
    public sealed class TaskDialogCallbackArgs
    {
        internal TaskDialogCallbackArgs(TaskDialogNotification notification, int buttonId)
        {
            Notification = notification;
            ButtonId = buttonId;
        }

        public TaskDialogNotification Notification { get; }

        public int ButtonId { get; }
    }
}
