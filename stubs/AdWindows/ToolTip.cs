// Stand-in for the CAD system's WPF control library: its tool tip, a plain WPF tool tip.
namespace Autodesk.Internal.Windows
{
    public class ToolTip : System.Windows.Controls.ToolTip
    {
    }
}
