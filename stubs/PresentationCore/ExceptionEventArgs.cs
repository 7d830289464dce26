// Stands in for WPF's System.Windows.Media.ExceptionEventArgs (PresentationCore), which Mono lacks:
// a failed decode's exception.
namespace System.Windows.Media
{
    public sealed class ExceptionEventArgs : EventArgs
    {
        internal ExceptionEventArgs(Exception errorException)
        {
            ErrorException = errorException;
        }

        public Exception ErrorException { get; }
    }
}
