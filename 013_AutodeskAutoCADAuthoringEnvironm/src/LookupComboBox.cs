using System.Windows.Forms;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Drop-down that discards key-release messages before the base control handles them.
    /// </summary>
    class LookupComboBox: ComboBox
    {
        private const int WM_KEYUP = 0x0101;

        protected override void WndProc(ref Message m)
        {
            // Swallowing WM_KEYUP keeps the text from being selected when the box has focus.
            if (m.Msg == WM_KEYUP)
            {
                //for drop down combo box, don't select text when it has focus
                return;
            }

            base.WndProc(ref m);
        }
    }
}
