// Stand-in for the CAD system: what a task dialog tells its callback.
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

        /// <summary>The hyperlink clicked and the button clicked: the plain dialog tells neither.</summary>
        public string Hyperlink { get; }
        public int ButtonId { get; }
    }
}
