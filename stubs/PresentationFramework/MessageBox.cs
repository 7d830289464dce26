// Stand-in for WPF's System.Windows.MessageBox (PresentationFramework), which Mono lacks: the calls that
// part 022 makes, shown as WinForms message boxes.
namespace System.Windows
{
    public sealed class MessageBox
    {
        private MessageBox()
        {
        }

        public static MessageBoxResult Show(string messageBoxText)
        {
            return Show(messageBoxText, "");
        }

        public static MessageBoxResult Show(string messageBoxText, string caption)
        {
            Forms.MessageBox.Show(messageBoxText, caption);
            return MessageBoxResult.OK;
        }
    }
}
