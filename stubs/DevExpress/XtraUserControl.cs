// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    /// <summary>A skinnable user control: here a plain UserControl.</summary>
    public class XtraUserControl : UserControl
    {
    }
}
