// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.Utils
{
    /// <summary>One text line of a super tool tip.</summary>
    public class ToolTipItem
    {
        public string Text { get; set; }
    }
}
