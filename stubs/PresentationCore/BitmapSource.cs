// Stands in for WPF's System.Windows.Media.Imaging.BitmapSource (PresentationCore), which Mono lacks.
namespace System.Windows.Media.Imaging
{
    public abstract class BitmapSource : ImageSource
    {
    }
}
