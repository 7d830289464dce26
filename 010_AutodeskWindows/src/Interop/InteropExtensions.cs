/*
 * Converts between System.Drawing and WPF types. Pixel formats go through one two-way table,
 * colors by copying the ARGB channels, and sizes by copying width and height. A BitmapSource
 * becomes a GDI+ Bitmap by copying its pixels, DPI and palette.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Media.Imaging;

using Autodesk.Windows.Forms;
using Autodesk.Windows.Media;

using Color2 = System.Windows.Media.Color;
using ILockMode2 = System.Drawing.Imaging.ImageLockMode;
using PixelFormat2 = System.Windows.Media.PixelFormat;
using PixelFormats2 = System.Windows.Media.PixelFormats;

namespace Autodesk.Windows.Interop
{
    public static class InteropExtensions
    {
        /// <summary>
        /// Each GDI+ format pairs with exactly one WPF format. Lookups fall back to Default or
        /// Undefined when a format is missing. The GDI+ Rgb formats store bytes as blue, green,
        /// red, which is why they pair with the Bgr formats.
        /// </summary>
        private static readonly BiDictionary<System.Drawing.Imaging.PixelFormat, System.Windows.Media.PixelFormat> PixelFormatDictionary = new BiDictionary<System.Drawing.Imaging.PixelFormat, System.Windows.Media.PixelFormat>()
        {
        {PixelFormat.Format16bppGrayScale, PixelFormats2.Gray16},

        {PixelFormat.Format1bppIndexed, PixelFormats2.Indexed1},
        {PixelFormat.Format4bppIndexed, PixelFormats2.Indexed4},
        {PixelFormat.Format8bppIndexed, PixelFormats2.Indexed8},

        {PixelFormat.Format16bppRgb555, PixelFormats2.Bgr555},
        {PixelFormat.Format16bppRgb565, PixelFormats2.Bgr565},
        {PixelFormat.Format24bppRgb, PixelFormats2.Bgr24},
        {PixelFormat.Format32bppRgb, PixelFormats2.Bgr32},

        {PixelFormat.Format32bppArgb, PixelFormats2.Bgra32},
        {PixelFormat.Format32bppPArgb, PixelFormats2.Pbgra32},

        {PixelFormat.Format48bppRgb, PixelFormats2.Rgb48},
        {PixelFormat.Format64bppArgb, PixelFormats2.Rgba64},
        {PixelFormat.Format64bppPArgb, PixelFormats2.Prgba64},
        };

        /// <summary>
        /// The pixels are copied raw into the locked buffer with the target's stride. This relies
        /// on the table mapping the source format to a GDI+ format with the same byte layout.
        /// </summary>
        public static System.Drawing.Bitmap ToSDBitmap(this BitmapSource bitmap)
        {
            System.Drawing.Bitmap dstBmp = new System.Drawing.Bitmap(bitmap.PixelWidth, bitmap.PixelHeight, bitmap.Format.ToSDPixelFormat());

            try
            {
                using (var dstBmpData = dstBmp.LockBitsDisposable(ILockMode2.WriteOnly, dstBmp.PixelFormat))
                    bitmap.CopyPixels(bitmap.PixelRect(), dstBmpData.Scan0, dstBmpData.Stride * dstBmpData.Height, dstBmpData.Stride);

                dstBmp.SetResolution((Single)bitmap.DpiX, (Single)bitmap.DpiY);
                if (bitmap.Palette != null)
                {
                    ColorPalette palette = dstBmp.Palette;
                    // Only as many entries as both palettes hold are copied; for example, a
                    // 2-color source into an 8bpp target fills entries 0 and 1. The Palette getter
                    // returns a copy, so the edited copy is assigned back.
                    for (int i = 0; i < bitmap.Palette.Colors.Count && i < palette.Entries.Length; i++)
                        palette.Entries[i] = bitmap.Palette.Colors[i].ToSDColor();
                    dstBmp.Palette = palette;
                }
                return dstBmp;
            }
            catch
            {
                // On any failure the partly built bitmap is disposed before the exception is
                // rethrown, so callers only ever receive a completed bitmap.
                dstBmp.Dispose();
                throw;
            }
        }

        public static PixelFormat2 ToSWMPixelFormat(this PixelFormat format)
        { return PixelFormatDictionary.TryGetSecondOrDefault(format, PixelFormats2.Default); }
        public static PixelFormat ToSDPixelFormat(this PixelFormat2 format)
        { return PixelFormatDictionary.TryGetFirstOrDefault(format, PixelFormat.Undefined); }

        public static Color ToSDColor(this Color2 color)
        { return Color.FromArgb(color.A, color.R, color.G, color.B); }
        public static Color2 ToSWMColor(this Color color)
        { return Color2.FromArgb(color.A, color.R, color.G, color.B); }

        public static System.Windows.Size ToSWSize(this System.Drawing.Size size) => new System.Windows.Size(size.Width, size.Height);
        public static System.Windows.Size ToSWSize(this System.Drawing.SizeF size) => new System.Windows.Size(size.Width, size.Height);
    }
}
