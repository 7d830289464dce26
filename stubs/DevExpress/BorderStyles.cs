// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles
    {
        Default,
        NoBorder
    }
}
