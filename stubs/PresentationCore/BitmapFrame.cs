// Stands in for WPF's System.Windows.Media.Imaging.BitmapFrame (PresentationCore), which Mono lacks:
// one frame of a decoder, a blank bitmap (see BitmapDecoder).
namespace System.Windows.Media.Imaging
{
    public sealed class BitmapFrame : BitmapSource
    {
        internal BitmapFrame(int pixelWidth, int pixelHeight)
            : base(pixelWidth, pixelHeight, 96, 96, PixelFormats.Bgra32)
        {
        }

        protected override Freezable CreateInstanceCore() => new BitmapFrame(PixelWidth, PixelHeight);
    }
}
