// Stands in for WPF's System.Windows.Media.ExceptionEventArgs (PresentationCore), which Mono lacks:
// the arguments of a failed decode's event, which no decode here raises.
namespace System.Windows.Media
{
    public sealed class ExceptionEventArgs : EventArgs
    {
    }
}
