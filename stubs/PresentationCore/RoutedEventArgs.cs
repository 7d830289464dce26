// Stand-in at run time under Mono for WPF's System.Windows.RoutedEventArgs (PresentationCore), which Mono lacks: only the type, so that
// the classes that name it load; WPF's windows don't run here.
namespace System.Windows
{
    public class RoutedEventArgs : System.EventArgs
    {
    }
}
