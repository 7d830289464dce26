// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    /// <summary>Shows the super tool tips of the controls that use it, through a WinForms ToolTip.</summary>
    public class ToolTipController : Component
    {
        private readonly ToolTip toolTip = new ToolTip();

        public ToolTipController(IContainer container)
        {
            container.Add(this);
        }

        public bool Rounded { get; set; }

        public ToolTipType ToolTipType { get; set; }

        public void SetSuperTip(Control control, SuperToolTip superTip)
        {
            toolTip.SetToolTip(control, superTip == null ? null : superTip.ToString());
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                toolTip.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
