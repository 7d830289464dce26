// Stands in for WPF's System.Windows.Media.Imaging.BitmapPalette (PresentationCore), which Mono lacks:
// the colours of an indexed bitmap.
using System.Collections.Generic;

namespace System.Windows.Media.Imaging
{
    public sealed class BitmapPalette
    {
        public BitmapPalette(IList<Color> colors)
        {
            Colors = new List<Color>(colors);
        }

        public IList<Color> Colors { get; }
    }
}
