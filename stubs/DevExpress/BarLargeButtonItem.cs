// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraBars
{
    /// <summary>A large bar button.</summary>
    public class BarLargeButtonItem : BarItem
    {
    }
}
