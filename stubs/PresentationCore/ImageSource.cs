// Stands in for WPF's System.Windows.Media.ImageSource (PresentationCore), which Mono lacks: the base
// of the images that ribbon and menu items hold, with its size in device-independent units.
namespace System.Windows.Media
{
    public abstract class ImageSource : Freezable
    {
        public abstract double Width { get; }
        public abstract double Height { get; }
    }
}
