// Stands in for WPF's System.Windows.Media.Imaging.BitmapImage (PresentationCore), which Mono lacks:
// an image named by its address, which is kept and not decoded (nothing here draws it).
namespace System.Windows.Media.Imaging
{
    public sealed class BitmapImage : BitmapSource
    {
        public BitmapImage()
        {
        }

        public BitmapImage(Uri uriSource)
        {
            UriSource = uriSource ?? throw new ArgumentNullException(nameof(uriSource));
        }

        public Uri UriSource { get; }

        protected override Freezable CreateInstanceCore() => new BitmapImage();
    }
}
