// Stand-in for the CAD system: a task dialog while it shows, as its callback sees it.
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public sealed class ActiveTaskDialog
    {
        private readonly Form form;

        internal ActiveTaskDialog(Form form)
        {
            this.form = form;
        }

        /// <summary>Enables or disables the button of the result.</summary>
        public void EnableButton(int buttonId, bool enable)
        {
            foreach (Control c in form.Controls)
                if (c is Button b && (int)b.Tag == buttonId)
                    b.Enabled = enable;
        }
    }
}
