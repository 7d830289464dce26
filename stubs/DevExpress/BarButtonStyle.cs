// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraBars
{
    public enum BarButtonStyle
    {
        Default,
        Check
    }
}
