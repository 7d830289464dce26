// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
    /// <summary>The place where a bar manager docks its bars on a form.</summary>
    public class BarDockControl : Panel
    {
        public BarDockControl()
        {
            Size = new System.Drawing.Size(0, 0);
        }
    }
}
