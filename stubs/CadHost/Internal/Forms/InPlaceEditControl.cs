// Stand-in for the CAD system: a text box laid over an item (of a list) to edit its text in place.
// Enter, or leaving the box, ends the edit: a changed text that the owner finds valid goes to the
// owner, one it refuses keeps the box open; Escape ends it unchanged.
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Internal.Forms
{
    public class InPlaceEditControl : TextBox
    {
        private readonly IInPlaceEditUpdater updater;

        public InPlaceEditControl(IInPlaceEditUpdater updater)
        {
            this.updater = updater;
            Visible = false;
        }

        /// <summary>The text when the edit began.</summary>
        public string OriginalText { get; private set; }

        public void BeginEdit(Rectangle bounds, string text)
        {
            OriginalText = text;
            Text = text;
            Bounds = bounds;
            Visible = true;
            Focus();
            SelectAll();
        }

        /// <summary>Ends the edit, handing a changed text to the owner when commit is set; false when the owner refuses it.</summary>
        private bool EndEdit(bool commit)
        {
            if (!Visible)
                return true;
            string text = Text;
            if (commit && text != OriginalText)
            {
                if (!updater.IpeIsValidText(this, text))
                    return false;
                Visible = false;
                updater.IpeUpdateText(this, text);
                return true;
            }
            Visible = false;
            return true;
        }

        protected override bool IsInputKey(Keys keyData)
        {
            return keyData == Keys.Enter || keyData == Keys.Escape || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Escape)
            {
                EndEdit(e.KeyCode == Keys.Enter);
                e.Handled = e.SuppressKeyPress = true;
                return;
            }
            base.OnKeyDown(e);
        }

        protected override void OnLeave(System.EventArgs e)
        {
            EndEdit(true);
            base.OnLeave(e);
        }
    }
}
