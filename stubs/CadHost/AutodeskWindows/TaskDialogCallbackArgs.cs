// Stand-in for the CAD system: what a task dialog tells its callback: the event, the verification box and the button clicked.
namespace Autodesk.Windows
{
    public sealed class TaskDialogCallbackArgs
    {
        internal TaskDialogCallbackArgs(TaskDialogNotification notification, bool verificationFlagChecked, int buttonId = 0)
        {
            Notification = notification;
            VerificationFlagChecked = verificationFlagChecked;
            ButtonId = buttonId;
        }

        public TaskDialogNotification Notification { get; }

        public bool VerificationFlagChecked { get; }

        /// <summary>The hyperlink clicked: the plain dialog has none.</summary>
        public string Hyperlink { get; }
        public int ButtonId { get; }
    }
}
