// Stand-in for the CAD system's user interface library: a tooltip whose content its owner gives when
// asked (NeedToolTip), shown as a WinForms tooltip at the mouse; a WPF tool tip in part 048's XAML.
using System;
using System.Windows.Forms;

namespace Autodesk.Internal.Windows
{
    public class ToolTip : System.Windows.Controls.ToolTip
    {
        private readonly System.Windows.Forms.ToolTip tip = new System.Windows.Forms.ToolTip();
        private Control shownOn;

        public new object Content { get; set; }

        public event EventHandler<NeedToolTipEventArgs> NeedToolTip;

        public void Show()
        {
            Form form = Form.ActiveForm;
            if (form == null || Content == null)
                return;
            shownOn = form;
            tip.Show(Content.ToString(), form, form.PointToClient(Control.MousePosition));
        }

        public void Close()
        {
            if (shownOn != null)
                tip.Hide(shownOn);
            shownOn = null;
        }

        /// <summary>Asks the owner for the content of the item under the mouse, and shows it.</summary>
        internal void Request(Control owner, object ownerItem)
        {
            var e = new NeedToolTipEventArgs(owner, ownerItem);
            NeedToolTip?.Invoke(this, e);
            Content = e.Content;
            Show();
        }
    }
}
