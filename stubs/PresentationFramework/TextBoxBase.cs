// Stand-in at run time under Mono for WPF's System.Windows.Controls.Primitives.TextBoxBase (PresentationFramework), which Mono lacks: only the type, so that
// the classes that name it load; WPF's windows don't run here.
namespace System.Windows.Controls.Primitives
{
    public class TextBoxBase : System.Windows.Controls.Control
    {
    }
}
