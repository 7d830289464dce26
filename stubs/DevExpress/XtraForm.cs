// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Windows.Forms;

namespace DevExpress.XtraEditors
{
    /// <summary>A skinnable form: here a plain Form.</summary>
    public class XtraForm : Form
    {
    }
}
