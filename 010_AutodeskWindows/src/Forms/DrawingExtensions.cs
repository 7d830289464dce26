/*
 * Extension helpers for GDI+ images: drawing at pixel size, reading resolutions as DpiValue or
 * DpiValue2D, locking bits through BitmapDataDisposable, setting resolution from DpiValue, and
 * building an Icon from a Bitmap through Win32 icon creation.
 */
namespace Autodesk.Windows.Forms
{
    using Drawing = global::System.Drawing;

    public static class DrawingExtensions
    {
        /// <summary>
        /// 依原始大小繪製影像
        /// </summary>
        public static void DrawImagePixelSize(this Drawing.Graphics graphics,
            Drawing.Image image, int x, int y)
        {
            // DrawImageUnscaled 無法修改影像大小
            graphics.DrawImage(image, x, y, image.Width, image.Height);
        }

        /// <summary>
        /// 取得影像的水平或垂直 DPI
        /// </summary>
        public static DpiValue DpiValue(this Drawing.Image image)
            => image.DpiValue(DpiValueComparer.Default);

        /// <summary>
        /// Reads both resolutions and lets the comparer reduce them to a single value.
        /// </summary>
        public static DpiValue DpiValue(this Drawing.Image image, DpiValueComparer comparer)
            => image.DpiValue2D().ToDpiValue(comparer);

        public static DpiValue2D DpiValue2D(this Drawing.Image image)
            => new
            (
                (DpiValue)image.HorizontalResolution,
                (DpiValue)image.VerticalResolution
            );

        public static DpiValue2D DpiValue2D(this Drawing.Graphics graphics)
            => new
            (
                (DpiValue)graphics.DpiX,
                (DpiValue)graphics.DpiY
            );

        /// <summary>
        /// Locks the whole image, from (0,0) to its full size.
        /// </summary>
        public static BitmapDataDisposable LockBitsDisposable
            (this Drawing.Bitmap bitmap,
            Drawing.Imaging.ImageLockMode mode, Drawing.Imaging.PixelFormat format)
            => new(bitmap,
            new Drawing.Rectangle(Drawing.Point.Empty, bitmap.Size), mode, format);

        public static BitmapDataDisposable LockBitsDisposable
            (this Drawing.Bitmap bitmap, Drawing.Rectangle rect,
            Drawing.Imaging.ImageLockMode mode, Drawing.Imaging.PixelFormat format)
            => new(bitmap, rect, mode, format);

        public static void SetResolution(this Drawing.Bitmap bitmap, DpiValue2D dpi)
            => bitmap.SetResolution(dpi.X, dpi.Y);

        public static void SetResolution(this Drawing.Bitmap bitmap, DpiValue x, DpiValue y)
            => bitmap.SetResolution((float)x, (float)y);

        /// <summary>
        /// Creates GDI bitmaps from the color image and from a same-sized 1 bpp mask, then joins
        /// them with CreateIconIndirect (fIcon = 1 requests an icon rather than a cursor). The
        /// result is cloned into a managed Icon so the native icon and both GDI bitmaps can be
        /// freed in finally; the caller owns only the clone.
        /// </summary>
        public static Drawing.Icon ToIcon(this Drawing.Bitmap bitmap)
        {
            using (Drawing.Bitmap mask = new(bitmap.Width, bitmap.Height,
                Drawing.Imaging.PixelFormat.Format1bppIndexed))
            {
                NativeMethods.ICONINFO info = new() { fIcon = 1 };
                nint handle = 0;
                try
                {
                    info.hbmColor = bitmap.GetHbitmap();
                    info.hbmMask = mask.GetHbitmap();
                    handle = NativeMethods.CreateIconIndirect(ref info);
                    return (Drawing.Icon)Drawing.Icon.FromHandle(handle).Clone();
                }
                finally
                {
                    // The finally block runs even when GetHbitmap or CreateIconIndirect throws,
                    // releasing whatever handles were created.
                    NativeMethods.DeleteObject(info.hbmColor);
                    NativeMethods.DeleteObject(info.hbmMask);
                    NativeMethods.DestroyIcon(handle);
                }
            }
        }
    }
}
