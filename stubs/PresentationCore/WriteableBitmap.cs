// Stands in for WPF's System.Windows.Media.Imaging.WriteableBitmap (PresentationCore), which Mono
// lacks: a bitmap with a back buffer that its user writes to between Lock and Unlock. It starts blank
// (as every bitmap here: nothing is decoded); its pixels are copied from the back buffer.
using System.Runtime.InteropServices;

namespace System.Windows.Media.Imaging
{
    public sealed class WriteableBitmap : BitmapSource
    {
        public WriteableBitmap(BitmapSource source)
            : this(source.PixelWidth, source.PixelHeight, source.DpiX, source.DpiY, source.Format, source.Palette)
        {
        }

        public WriteableBitmap(int pixelWidth, int pixelHeight, double dpiX, double dpiY, PixelFormat pixelFormat, BitmapPalette palette)
            : base(pixelWidth, pixelHeight, dpiX, dpiY, pixelFormat)
        {
            BackBufferStride = (pixelWidth * pixelFormat.BitsPerPixel + 31) / 32 * 4;
            BackBuffer = Marshal.AllocHGlobal(Math.Max(1, BackBufferStride * pixelHeight));
            Marshal.Copy(new byte[BackBufferStride * pixelHeight], 0, BackBuffer, BackBufferStride * pixelHeight);
        }

        ~WriteableBitmap()
        {
            Marshal.FreeHGlobal(BackBuffer);
        }

        public IntPtr BackBuffer { get; }
        public int BackBufferStride { get; }

        public void Lock()
        {
        }

        public void Unlock()
        {
        }

        public void AddDirtyRect(Int32Rect dirtyRect)
        {
        }

        public override void CopyPixels(Int32Rect sourceRect, IntPtr buffer, int bufferSize, int stride)
        {
            Int32Rect rect = sourceRect.IsEmpty ? new Int32Rect(0, 0, PixelWidth, PixelHeight) : sourceRect;
            int bytesPerPixel = (Format.BitsPerPixel + 7) / 8;
            byte[] row = new byte[rect.Width * bytesPerPixel];
            for (int y = 0; y < rect.Height && y * stride + row.Length <= bufferSize; y++)
            {
                Marshal.Copy(BackBuffer + (rect.Y + y) * BackBufferStride + rect.X * bytesPerPixel, row, 0, row.Length);
                Marshal.Copy(row, 0, buffer + y * stride, row.Length);
            }
        }

        protected override Freezable CreateInstanceCore() => new WriteableBitmap(this);
    }
}
