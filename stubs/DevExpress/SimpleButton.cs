// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    /// <summary>A push button; its super tool tip is shown through its tool tip controller.</summary>
    public class SimpleButton : Button, BaseControl
    {
        private SuperToolTip superTip;
        private ToolTipController toolTipController;

        public SuperToolTip SuperTip
        {
            get { return superTip; }
            set { superTip = value; ShowTip(); }
        }

        public ToolTipController ToolTipController
        {
            get { return toolTipController; }
            set { toolTipController = value; ShowTip(); }
        }

        private void ShowTip()
        {
            if (toolTipController != null)
            {
                toolTipController.SetSuperTip(this, superTip);
            }
        }
    }
}
