/*
 * Converts GDI+ bitmaps, HBITMAP handles, icons and resource-manager objects into WPF BitmapSource
 * values. Most paths load the image into an adaptive bitmap core, take its current bitmap and copy
 * the pixels into a WPF bitmap. The result is then passed to AdaptiveBitmapDefault.Marker.Draw
 * with yellow and the chosen scale. InteropAdaptiveBitmap itself is a BitmapSource that forwards
 * its size, format, DPI, palette and pixel copies to a wrapped source.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;

using Autodesk.Windows.Forms;
using Autodesk.Windows.Media;

using Color = System.Windows.Media.Color;

namespace Autodesk.Windows.Interop
{
    public sealed class InteropAdaptiveBitmap : BitmapSource
    {
        private BitmapSource _source;

        private InteropAdaptiveBitmap(BitmapSource source)
        { _source = source; }

        /// <summary>
        /// Subscriptions are discarded, so handlers attached here are never called.
        /// </summary>
        public override event EventHandler<ExceptionEventArgs> DecodeFailed
        { add { } remove { } }

        public override double DpiX => _source.DpiX;
        public override double DpiY => _source.DpiY;

        public override PixelFormat Format => _source.Format;
        public override BitmapPalette Palette => _source.Palette;

        public override int PixelHeight => _source.PixelHeight;
        public override int PixelWidth => _source.PixelWidth;

        /// <summary>
        /// Freezable cloning creates a wrapper around a new empty BitmapImage instead of the
        /// current source.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        { return new InteropAdaptiveBitmap(new BitmapImage()); }

        public override void CopyPixels(Array pixels, int stride, int offset)
        { _source.CopyPixels(pixels, stride, offset); }
        public override void CopyPixels(Int32Rect sourceRect, Array pixels, int stride, int offset)
        { _source.CopyPixels(sourceRect, pixels, stride, offset); }
        public override void CopyPixels(Int32Rect sourceRect, IntPtr buffer, int bufferSize, int stride)
        { _source.CopyPixels(sourceRect, buffer, bufferSize, stride); }

        public static BitmapSource FromBitmap(System.Drawing.Bitmap bitmap)
        {
            if (bitmap == null)
                return null;

            DrawingAdaptiveBitmapCore bmp = new DrawingAdaptiveBitmapCore();
            bmp.Add(bitmap);
            bmp.Get();

            // Images with alpha are locked as 32bpp ARGB and all others as 32bpp RGB. The matching
            // AdaptiveBitmapDefault format is chosen for the WPF copy.
            bool alpha = bmp.CurrentBitmap.PixelFormat.HasFlag(System.Drawing.Imaging.PixelFormat.Alpha);

            // The pixel lock is held only while the pixels are copied into the WPF bitmap; it is
            // released before the result is returned.
            using (var data = bmp.CurrentBitmap.LockBitsDisposable(System.Drawing.Imaging.ImageLockMode.ReadOnly, alpha ? System.Drawing.Imaging.PixelFormat.Format32bppArgb : System.Drawing.Imaging.PixelFormat.Format32bppRgb))
                return AdaptiveBitmapDefault.Marker.Draw(FromBitmap(data, bmp.CurrentBitmap.DpiValue2D(), alpha ? AdaptiveBitmapDefault.FormatA : AdaptiveBitmapDefault.Format), System.Windows.Media.Colors.Yellow, bmp.CurrentScale);
        }
        private static BitmapSource FromBitmap(BitmapDataDisposable data, DpiValue2D dpi, PixelFormat format)
        {
            // A positive stride means the rows are top-down and contiguous, so Stride times Height
            // bytes are copied in one call.
            if (data.Stride > 0)
                return BitmapSource.Create(data.Width, data.Height, dpi.X, dpi.Y, format, null, data.Scan0, data.Stride * data.Height, data.Stride);

            // Bottom-Up to Top-Down.
            WriteableBitmap wbmp = new WriteableBitmap(data.Width, data.Height, dpi.X, dpi.Y, format, null);

            // With a negative stride, row y lies at Scan0 + y*Stride, lower in memory. For
            // example, at width 10 and 32bpp the stride is -40, so row 2 is at Scan0 - 80. Each
            // row copies -Stride bytes into the top-down back buffer.
            unsafe
            {
                using (wbmp.LockDisposable(true))
                    for (Int32 y = 0; y < data.Height; y++)
                        Buffer.MemoryCopy((void*)(data.Scan0 + y * data.Stride), (void*)(wbmp.BackBuffer + y * wbmp.BackBufferStride), wbmp.BackBufferStride, -data.Stride);
            }

            return wbmp;
        }

        public static BitmapSource FromHBitmap(IntPtr bitmap, Boolean destroy)
        {
            if (bitmap == IntPtr.Zero)
                return null;

            // GetObject fills a full DIBSECTION only when the handle is a DIB section, which sets
            // this flag.
            Boolean astrask = false;

            Int32 bufferLength = Marshal.SizeOf<NativeMethods.DIBSECTION>();
            NativeMethods.DIBSECTION dib;
            unsafe
            {
                if (NativeMethods.GetObject(bitmap, bufferLength, (IntPtr)(&dib)) == bufferLength)
                    astrask = true;
            }

            if (astrask)
            {
                // DIB sections are converted by WPF interop, then given the system DPI, and marked
                // with scale One.
                BitmapSource wic = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(bitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                BitmapSource bmp = AdaptiveBitmapDefault.ConvertDpi(wic, DpiValue2D.System);

                // The handle is deleted only after WPF has built its own bitmap from it.
                if (destroy)
                    NativeMethods.DeleteObject(bitmap);

                return AdaptiveBitmapDefault.Marker.Draw(bmp, System.Windows.Media.Colors.Yellow, ScaleFactor.One);
            }

            // Other handles go through GDI+ and FromBitmap, and the handle is deleted only after
            // the conversion succeeds.
            using (System.Drawing.Bitmap bmp = System.Drawing.Bitmap.FromHbitmap(bitmap)) // Throws on error.
            {
                BitmapSource wpf = FromBitmap(bmp);

                if (destroy)
                    NativeMethods.DeleteObject(bitmap);

                return wpf;
            }
        }
        public static BitmapSource FromHBitmap(IntPtr bitmap, Boolean destroy, Color transparent)
        {
            BitmapSource source = FromHBitmap(bitmap, destroy);

            if (source == null)
                return null;

            // The result is wrapped with a map from the given color to Transparent.
            return new ColorReplacedBitmap(source, new Dictionary<Color, Color>() { { transparent, Colors.Transparent } });
        }
        public static BitmapSource FromIcon(Icon icon)
        {
            if (icon == null)
                return null;

            using (System.Drawing.Bitmap bmp = icon.ToBitmap())
            {
                // Setting the resolution gives the converted result the standard DPI instead of
                // the value ToBitmap produced.
                bmp.SetResolution(DpiValue2D.Standard);
                return FromBitmap(bmp);
            }
        }
        public static BitmapSource FromResourceManager(ResourceManager resource, String name)
        {
            if (resource == null)
                return null;
            if (String.IsNullOrEmpty(name))
                return null;

            // Only a Bitmap, an Icon or a byte array is converted; any other object, or a missing
            // one, gives null.
            Object obj = resource.GetObject(name);

            if (obj is System.Drawing.Bitmap bmp)
                return FromBitmap(bmp);

            if (obj is Icon icon)
                return FromIcon(icon);

            // A byte array is loaded as an image stream, and a NotSupportedException during
            // loading gives null instead of throwing.
            if (obj is Byte[] array)
                try
                {
                    using (MemoryStream stream = new MemoryStream(array))
                    {
                        AdaptiveBitmapCore bitmap = new AdaptiveBitmapCore();
                        bitmap.Add(stream);
                        bitmap.Get();
                        return AdaptiveBitmapDefault.Marker.Draw(bitmap.CurrentBitmap, System.Windows.Media.Colors.Yellow, bitmap.CurrentScale);
                    }
                }
                catch (NotSupportedException) { }

            return null;
        }
    }
}
