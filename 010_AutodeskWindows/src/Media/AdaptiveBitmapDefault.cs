/*
 * Shared defaults for adaptive bitmaps: DPI and size comparers, two 32-bit working pixel formats,
 * metadata tags and a default marker setting. Helpers normalize bitmaps to those formats and
 * restamp DPI. ConvertDpi first runs ConvertFormat, then copies the pixels unchanged into a new
 * WriteableBitmap that carries the requested DPI. ConvertTag builds an IFD metadata query path for
 * a numeric tag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Autodesk.Windows.Media;

internal static class AdaptiveBitmapDefault
{
    public static DpiValueComparer Dpi { get; } = DpiValueComparer.Default;

    public static SizeComparer Size { get; } = SizeComparer.Default;

    public static PixelFormat Format { get; } = PixelFormats.Bgr32;

    public static PixelFormat FormatA { get; } = PixelFormats.Bgra32;

    public static int VersionTag { get; } = 0xFEAC;

    public static byte[] VersionValue { get; } = [0x41, 0x41, 0x42, 0x00, 0x5A, 0xD7, 0x9B, 0xD2];

    public static int ThemeTag { get; } = 0xFF20;

    public static Comparer<DpiValue> DpiReverse { get; } = DpiValueComparer.Default.ToReverse();

    /// <summary>
    /// Enabled is false, so AdaptiveBitmapMarker.Draw returns its input untouched (EnabledAny is
    /// false) until Enabled is set; only the Edge and Scale overlays would then draw.
    /// </summary>
    public static AdaptiveBitmapMarker Marker { get; } = new()
    {
        Dpi = false,
        Edge = true,
        Enabled = false,
        Scale = true,
        Size = false
    };

    public static BitmapSource? ConvertDpi(BitmapSource? source, DpiValue2D dpi)
    {
        // Null input or a DPI that fails the comparer's validity check is returned as is.
        if (source is null || !dpi.IsValid(Dpi))
            return source;

        // Normalizing first guarantees a 32-bit format, so stride * height bytes hold the whole
        // image for the copy below.
        source = ConvertFormat(source);

        var width = source.PixelWidth;
        var height = source.PixelHeight;

        // The pixels stay the same and only the DPI changes, so the displayed size changes: e.g.
        // 96×96 pixels at 192 DPI shows as 48×48 device-independent units.
        var target = new WriteableBitmap(width, height, dpi.X, dpi.Y, source.Format, null);

        var stride = target.BackBufferStride;
        using (target.LockDisposable(dirtyAll: true))
            source.CopyPixels(Int32Rect.Empty, target.BackBuffer, stride * height, stride);

        return target;
    }

    /// <summary>
    /// Bitmaps with alpha become Bgra32; any other format becomes Bgr32, which has no alpha.
    /// </summary>
    public static BitmapSource? ConvertFormat(BitmapSource? source)
    {
        return source is null || source.Format == FormatA || source.Format == Format
            ? source
            : new FormatConvertedBitmap(source, HasAlpha(source) ? FormatA : Format, null, 0);
    }

    private static bool HasAlpha(BitmapSource source)
    {
        var format = source.Format;
        // Formats that carry alpha count directly, as does an indexed palette with any entry that
        // isn't fully opaque. Bgra32 is not listed because ConvertFormat returns it before calling
        // here.
        return format == PixelFormats.Pbgra32 || format == PixelFormats.Rgba64 || format == PixelFormats.Prgba64
            || format == PixelFormats.Rgba128Float || format == PixelFormats.Prgba128Float
            || (source.Palette is { } palette && palette.Colors.Any(c => c.A < byte.MaxValue));
    }

    public static BitmapSource? ConvertFormatA(BitmapSource? source)
    {
        return source is null || source.Format == FormatA ? source : new FormatConvertedBitmap(source, FormatA, null, 0);
    }

    public static string ConvertTag(int tag)
    {
        // E.g. tag 65312 (0xFF20) yields the query path /ifd/{ushort=65312}.
        return FormattableString.Invariant($"/ifd/{{ushort={tag}}}");
    }
}
