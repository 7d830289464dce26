/*
 * WPF helpers for bitmaps and colours: reading a bitmap's DPI as the library's DPI value types,
 * scoping a WriteableBitmap lock, alpha-compositing two colours, scaling a bitmap to a target
 * size, and converting between scale factors and ScaleTransform.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Autodesk.Windows.Media;

public static class MediaExtensions
{
    public static DpiValue2D DpiValue2D(this BitmapSource bitmap)
    {
        return new((DpiValue)bitmap.DpiX, (DpiValue)bitmap.DpiY);
    }

    /// <summary>
    /// Locks immediately and returns a disposable. Disposing it first marks the whole bitmap dirty
    /// when dirtyAll is set, then unlocks; dirty rects must be added while the bitmap is still
    /// locked, which this order keeps.
    /// </summary>
    public static IDisposable LockDisposable(this WriteableBitmap bitmap, bool dirtyAll)
    {
        bitmap.Lock();
        return new ManagedDisposable<WriteableBitmap>(bmp =>
        {
            if (dirtyAll)
                bmp.AddDirtyRect(bmp.PixelRect());
            bmp.Unlock();
        }, bitmap);
    }

    public static Int32Rect PixelRect(this BitmapSource bitmap)
    {
        return new(0, 0, bitmap.PixelWidth, bitmap.PixelHeight);
    }

    /// <summary>
    /// Source-over compositing on scRGB alpha: a fully transparent foreground returns the
    /// background, and a fully opaque one returns the foreground.
    /// </summary>
    public static Color Blend(this Color foreground, Color background)
    {
        return foreground.ScA switch
        {
            0 => background,
            1 => foreground,
            _ => Internal()
        };

        Color Internal()
        {
            // Result alpha is aF + (1 - aF)·aB, and each channel is the alpha-weighted mix divided
            // by that alpha, then rounded. E.g. red at 0.5 over opaque blue gives alpha 1 with R =
            // 128 and B = 128.
            var alpha = (1 - foreground.ScA) * background.ScA + foreground.ScA;
            foreground.B = (byte)(((1 - foreground.ScA) * background.ScA * background.B + foreground.ScA * foreground.B) / alpha + 0.5f);
            foreground.G = (byte)(((1 - foreground.ScA) * background.ScA * background.G + foreground.ScA * foreground.G) / alpha + 0.5f);
            foreground.R = (byte)(((1 - foreground.ScA) * background.ScA * background.R + foreground.ScA * foreground.R) / alpha + 0.5f);
            foreground.ScA = alpha;
            return foreground;
        }
    }

    public static DpiValue DpiValue(this BitmapSource bitmap)
    {
        return bitmap.DpiValue(DpiValueComparer.Default);
    }

    public static DpiValue DpiValue(this BitmapSource bitmap, DpiValueComparer comparer)
    {
        return bitmap.DpiValue2D().ToDpiValue(comparer);
    }

    public static BitmapSource Scale(this BitmapSource bitmap, Size targetSize)
    {
        // The factor compares the target with the bitmap's device-independent size, not its
        // pixels: a 32-unit-wide bitmap scaled to 48 gives X = 1.5. An unchanged size returns the
        // same instance.
        var factor = new ScaleFactor2D(targetSize.Width / bitmap.Width, targetSize.Height / bitmap.Height);
        return factor == ScaleFactor2D.One ? bitmap : new TransformedBitmap(bitmap, factor.ToScaleTransform());
    }

    public static Size Size(this ImageSource image)
    {
        return new(image.Width, image.Height);
    }

    public static ScaleFactor2D ToScaleFactor2D(this ScaleTransform transform)
    {
        return new(transform.ScaleX, transform.ScaleY);
    }

    public static ScaleTransform ToScaleTransform(this ScaleFactor factor)
    {
        return new((double)factor, (double)factor);
    }

    public static ScaleTransform ToScaleTransform(this ScaleFactor2D factor)
    {
        return new(factor.X, factor.Y);
    }
}
