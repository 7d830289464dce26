// Stands in for WPF's System.Windows.Media.ImageSource (PresentationCore), which Mono lacks: the base
// of the images that ribbon and menu items hold.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}
