// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>A multi-line, read-only text box.</summary>
    public class MemoEdit : TextBox
    {
        private readonly RepositoryItemMemoEdit properties = new RepositoryItemMemoEdit();

        public MemoEdit()
        {
            Multiline = true;
            ReadOnly = true;
            ScrollBars = ScrollBars.Vertical;
        }

        /// <summary>Colours are drawn opaque: only their red, green and blue count.</summary>
        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = Color.FromArgb(255, value); }
        }

        public override Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = Color.FromArgb(255, value); }
        }

        /// <summary>The edited value; its text is shown.</summary>
        public object EditValue
        {
            get { return Text; }
            set { Text = value == null ? string.Empty : value.ToString(); }
        }

        public RepositoryItemMemoEdit Properties
        {
            get { return properties; }
        }
    }
}
