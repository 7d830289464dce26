// Stand-in for the CAD system: a task dialog while it is shown, as its callback sees it.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public sealed class ActiveTaskDialog
    {
        internal Dictionary<int, Button> Buttons { get; } = new Dictionary<int, Button>();

        internal CheckBox Verification { get; set; }

        public void EnableButton(int buttonId, bool enable)
        {
            if (Buttons.TryGetValue(buttonId, out Button button))
                button.Enabled = enable;
        }

        public void ClickVerification(bool checkedState, bool setKeyboardFocusToCheckBox)
        {
            Verification.Checked = checkedState;
        }
    }
}
