// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using DevExpress.Utils;

namespace DevExpress.XtraEditors
{
    /// <summary>
    /// What the editors share and the callers use: a super tool tip. An interface here, so that
    /// each editor can derive from its nearest WinForms control.
    /// </summary>
    public interface BaseControl
    {
        SuperToolTip SuperTip { get; set; }
    }
}
