/*
 * A WinForms button whose BecomingActiveButton is true only while it handles its focus-gain
 * message, so code run during that message can tell.
 */
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class FocusableButton : Button
    {
        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            if (m.Msg == 0x0007) // This is WM_SETFOCUS
            {
                BecomingActiveButton = true;
            }
            base.WndProc(ref m);
            BecomingActiveButton = false;
        }

        public bool BecomingActiveButton { get; set; }
    }
}
