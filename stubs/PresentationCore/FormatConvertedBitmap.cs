// Stands in for WPF's System.Windows.Media.Imaging.FormatConvertedBitmap (PresentationCore), which
// Mono lacks: a bitmap in another pixel format, of the source's size and resolution (blank, as every
// bitmap here).
namespace System.Windows.Media.Imaging
{
    public sealed class FormatConvertedBitmap : BitmapSource
    {
        public FormatConvertedBitmap(BitmapSource source, PixelFormat destinationFormat, BitmapPalette destinationPalette, double alphaThreshold)
            : base(source.PixelWidth, source.PixelHeight, source.DpiX, source.DpiY, destinationFormat)
        {
        }

        protected override Freezable CreateInstanceCore() => new FormatConvertedBitmap(this, Format, null, 0);
    }
}
