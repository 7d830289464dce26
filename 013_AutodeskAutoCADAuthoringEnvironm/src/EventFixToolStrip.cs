/*
 * A ToolStrip that, after default handling of a mouse-activation message, turns an
 * activate-and-discard reply into plain activate, so the click that activates the window is not
 * dropped.
 */
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class EventFixToolStrip : ToolStrip
    {
        const int WM_MOUSEACTIVATE = 0x0021, // 33
                  MA_ACTIVATE      = 0x0001, // 1
                  MA_ACTIVATEANDEAT = 0x0002; // 2

        public EventFixToolStrip()
        { }

        protected override void WndProc(ref Message m)
        {
            // The base handler runs first so that m.Result holds its answer before it is checked.
            base.WndProc(ref m);

            if( m.Msg == WM_MOUSEACTIVATE && m.Result == (System.IntPtr)MA_ACTIVATEANDEAT )
				m.Result = (System.IntPtr)MA_ACTIVATE;
        }
    }
}
