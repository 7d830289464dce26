// Stand-in at run time under Mono for WPF's System.Windows.Controls.MenuItem (PresentationFramework), which Mono lacks: only the type, so that
// the classes that name it load; WPF's windows don't run here.
namespace System.Windows.Controls
{
    public class MenuItem : System.Windows.Controls.HeaderedItemsControl
    {
    }
}
