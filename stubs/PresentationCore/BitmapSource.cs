// Stands in for WPF's System.Windows.Media.Imaging.BitmapSource (PresentationCore), which Mono lacks:
// a bitmap's size, resolution and format. Nothing is decoded here, so its pixels are all zero
// (a transparent image).
using System.Runtime.InteropServices;

namespace System.Windows.Media.Imaging
{
    public abstract class BitmapSource : ImageSource
    {
        private readonly int _width;
        private readonly int _height;
        private readonly double _dpiX = 96;
        private readonly double _dpiY = 96;
        private readonly PixelFormat _format = PixelFormats.Default;

        protected BitmapSource()
        {
        }

        internal BitmapSource(int pixelWidth, int pixelHeight, double dpiX, double dpiY, PixelFormat format)
        {
            _width = pixelWidth;
            _height = pixelHeight;
            _dpiX = dpiX;
            _dpiY = dpiY;
            _format = format;
        }

        /// <summary>
        /// Handlers are dropped and never called, unlike WPF, which raises this event when decoding
        /// fails.
        /// </summary>
        public virtual event EventHandler<ExceptionEventArgs> DecodeFailed
        {
            add { }
            remove { }
        }

        public virtual double DpiX => _dpiX;
        public virtual double DpiY => _dpiY;
        public virtual PixelFormat Format => _format;
        /// <summary>
        /// Always null here, even for indexed formats, whose palette WPF returns.
        /// </summary>
        public virtual BitmapPalette Palette => null;
        public virtual int PixelWidth => _width;
        public virtual int PixelHeight => _height;
        public override double Width => DpiX > 0 ? PixelWidth * 96 / DpiX : PixelWidth;
        public override double Height => DpiY > 0 ? PixelHeight * 96 / DpiY : PixelHeight;

        public virtual void CopyPixels(Array pixels, int stride, int offset)
        {
            CopyPixels(Int32Rect.Empty, pixels, stride, offset);
        }

        /// <summary>
        /// Fills the buffer with zeros rather than copying pixels as WPF does.
        /// </summary>
        public virtual void CopyPixels(Int32Rect sourceRect, Array pixels, int stride, int offset)
        {
            Array.Clear(pixels, offset, Math.Min(pixels.Length - offset, stride * Rect(sourceRect).Height));
        }

        public virtual void CopyPixels(Int32Rect sourceRect, IntPtr buffer, int bufferSize, int stride)
        {
            Int32Rect rect = Rect(sourceRect);
            byte[] row = new byte[(rect.Width * Format.BitsPerPixel + 7) / 8];
            for (int y = 0; y < rect.Height && y * stride + row.Length <= bufferSize; y++)
                Marshal.Copy(row, 0, buffer + y * stride, row.Length);
        }

        private Int32Rect Rect(Int32Rect sourceRect)
        {
            return sourceRect.IsEmpty ? new Int32Rect(0, 0, PixelWidth, PixelHeight) : sourceRect;
        }
    }
}
