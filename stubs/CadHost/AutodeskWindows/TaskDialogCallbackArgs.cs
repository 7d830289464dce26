// Stand-in for the CAD system: a task dialog's notification to its callback.
namespace Autodesk.Windows
{
    public sealed class TaskDialogCallbackArgs
    {
        internal TaskDialogCallbackArgs(TaskDialogNotification notification, bool verificationFlagChecked)
        {
            Notification = notification;
            VerificationFlagChecked = verificationFlagChecked;
        }

        public TaskDialogNotification Notification { get; }

        public bool VerificationFlagChecked { get; }
    }
}
