/*
 * Builds a Bgra32 copy of a source bitmap in which every pixel whose exact ARGB value is a key of
 * the map is overwritten with the mapped color, then serves all BitmapSource members from that
 * copy. Unmapped pixels, and all pixels when the map is null or empty, keep their values.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Media.Imaging;

namespace Autodesk.Windows.Media
{
    public class ColorReplacedBitmap : BitmapSource
    {
        public unsafe ColorReplacedBitmap(BitmapSource source, IDictionary<Color, Color> map)
        {
            // A null source yields an empty BitmapImage, which is also how CreateInstanceCore
            // builds Freezable copies.
            if (source is null)
            {
                _source = new BitmapImage();
                return;
            }
            // Converting to Bgra32 fixes the in-memory byte order the loop relies on: blue, green,
            // red, alpha.
            if (source.Format != PixelFormats.Bgra32)
            {
                source = new FormatConvertedBitmap(source, PixelFormats.Bgra32, null, 0.0);
            }
            int width = source.PixelWidth;
            int height = source.PixelHeight;
            WriteableBitmap destination = new WriteableBitmap(width, height, source.DpiX, source.DpiY, PixelFormats.Bgra32, null);
            int stride = destination.BackBufferStride;
            // For Bgra32 this is (32 + 7) / 8 = 4 bytes per pixel.
            int bytePerPixel = (destination.Format.BitsPerPixel + 7) / 8;
            using (destination.LockDisposable(true))
            {
                // Int32Rect.Empty copies the whole image into the back buffer, whose size is
                // stride times height.
                source.CopyPixels(Int32Rect.Empty, destination.BackBuffer, stride * height, stride);
                if (map is not null && map.Count > 0)
                {
                    byte* buffer = (byte*)destination.BackBuffer;
                    for (int y = 0; y < height; y++)
                    {
                        for (int x = 0; x < width; x++)
                        {
                            // Rows start at y * stride, which can exceed width * 4; with stride
                            // 64, pixel (3, 2) sits at 2 * 64 + 3 * 4 = 140.
                            byte* ptr = buffer + y * stride + x * bytePerPixel;
                            // Alpha is part of the lookup key, so a mapped opaque color does not
                            // match the same RGB at another alpha.
                            Color color = Color.FromArgb(ptr[3], ptr[2], ptr[1], ptr[0]);
                            if (map.TryGetValue(color, out Color value))
                            {
                                ptr[3] = value.A;
                                ptr[2] = value.R;
                                ptr[1] = value.G;
                                ptr[0] = value.B;
                            }
                        }
                    }
                }
            }
            _source = destination;
        }

        /// <summary>
        /// Handlers are discarded, so subscribing has no effect.
        /// </summary>
        public override event EventHandler<ExceptionEventArgs> DecodeFailed
        {
            add { }
            remove { }
        }
        public override double DpiX { get { return _source.DpiX; } }
        public override double DpiY { get { return _source.DpiY; } }
        public override PixelFormat Format { get { return _source.Format; } }
        public override BitmapPalette Palette { get { return _source.Palette; } }
        public override int PixelHeight { get { return _source.PixelHeight; } }
        public override int PixelWidth { get { return _source.PixelWidth; } }
        public override void CopyPixels(Array pixels, int stride, int offset)
        {
            _source.CopyPixels(pixels, stride, offset);
        }
        public override void CopyPixels(Int32Rect sourceRect, Array pixels, int stride, int offset)
        {
            _source.CopyPixels(sourceRect, pixels, stride, offset);
        }
        public override void CopyPixels(Int32Rect sourceRect, IntPtr buffer, int bufferSize, int stride)
        {
            _source.CopyPixels(sourceRect, buffer, bufferSize, stride);
        }
        protected override Freezable CreateInstanceCore()
        {
            return new ColorReplacedBitmap(null, null);
        }

        private BitmapSource _source;
    }
}
