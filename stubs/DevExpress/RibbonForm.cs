// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraBars.Ribbon
{
    /// <summary>A form with a ribbon: here a plain form.</summary>
    public class RibbonForm : DevExpress.XtraEditors.XtraForm
    {
    }
}
