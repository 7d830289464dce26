// Stands in for WPF's System.Windows.Media.Imaging.BitmapDecoder (PresentationCore), which Mono lacks.
// There is no image decoder here, and the WPF resource assemblies that the dialogs' pack:// addresses
// name are not in the project: an image read from an address has one frame, a blank (transparent)
// 16 by 16 icon at 96 DPI, the size of the dialogs' icons.
using System.Collections.ObjectModel;

namespace System.Windows.Media.Imaging
{
    public sealed class BitmapDecoder
    {
        private BitmapDecoder(BitmapFrame frame)
        {
            Frames = new ReadOnlyCollection<BitmapFrame>(new[] { frame });
        }

        public ReadOnlyCollection<BitmapFrame> Frames { get; }

        public static BitmapDecoder Create(Uri bitmapUri, BitmapCreateOptions createOptions, BitmapCacheOption cacheOption)
        {
            if (bitmapUri == null)
                throw new ArgumentNullException(nameof(bitmapUri));
            return new BitmapDecoder(new BitmapFrame(16, 16));
        }
    }
}
