// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    /// <summary>A label whose appearance settings apply to it.</summary>
    public class LabelControl : Label
    {
        private readonly AppearanceObject appearance;

        public LabelControl()
        {
            appearance = new AppearanceObject(this);
        }

        /// <summary>The text colour is drawn opaque: only its red, green and blue count.</summary>
        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = Color.FromArgb(255, value); }
        }

        public AppearanceObject Appearance
        {
            get { return appearance; }
        }
    }
}
