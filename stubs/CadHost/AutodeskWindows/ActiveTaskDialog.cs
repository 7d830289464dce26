// Stand-in for the CAD system's windows library: the task dialog on the screen, as its callback sees it.
namespace Autodesk.Windows
{
    public sealed class ActiveTaskDialog
    {
        /// <summary>Whether the verification box is checked (the stand-in's dialogs show none).</summary>
        internal bool Verified { get; private set; }

        public void ClickVerification(bool checkedState, bool setKeyboardFocusToCheckBox)
        {
            Verified = checkedState;
        }
    }
}
