/*
 * Stamps diagnostic overlays onto a bitmap: a top-left block with the DPI as a number, a
 * bottom-right scale readout, the pixel width and height, and coloured edge lines. Each overlay
 * has its own flag, and all of them are gated by Enabled. The public Draw converts to Bgra32 and
 * writes into the locked back buffer of a WriteableBitmap; it draws in place when given a Bgra32
 * WriteableBitmap. The private Draw renders numbers in a tiny bitmap font and returns the label's
 * size, so the DPI block can grow to cover it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Autodesk.Windows.Media;

internal sealed class AdaptiveBitmapMarker
{
    #region Alignment enum

    /// <summary>
    /// One horizontal and one vertical bit pick a corner; the private Draw tests Left before Right
    /// and Top before Bottom.
    /// </summary>
    private enum Alignment
    {
        Left = 1 << 0,
        Right = 1 << 1,
        Top = 1 << 2,
        Bottom = 1 << 3,
        TopLeft = Top | Left,
        TopRight = Top | Right,
        BottomLeft = Bottom | Left,
        BottomRight = Bottom | Right
    }

    #endregion

    /// <summary>
    /// Glyph rows for the numeric labels, one byte per row of a 3×5 cell, read as 1-bit indexed
    /// pixels from the high bit. The private Draw indexes this by digit value 0–9 and uses index 10
    /// for negative values.
    /// </summary>
    private static readonly byte[][] _digitData =
    [
        [0b1110_0000, 0b1010_0000, 0b1010_0000, 0b1010_0000, 0b1110_0000],
        [0b0010_0000, 0b0010_0000, 0b0010_0000, 0b0010_0000, 0b0010_0000],
        [0b1110_0000, 0b0010_0000, 0b1110_0000, 0b1000_0000, 0b1110_0000],
        [0b1110_0000, 0b0010_0000, 0b1110_0000, 0b0010_0000, 0b1110_0000],
        [0b1010_0000, 0b1010_0000, 0b1110_0000, 0b0010_0000, 0b0010_0000],
        [0b1110_0000, 0b1000_0000, 0b1110_0000, 0b0010_0000, 0b1110_0000],
        [0b1110_0000, 0b1000_0000, 0b1110_0000, 0b1010_0000, 0b1110_0000],
        [0b1110_0000, 0b0010_0000, 0b0010_0000, 0b0010_0000, 0b0010_0000],
        [0b1110_0000, 0b1010_0000, 0b1110_0000, 0b1010_0000, 0b1110_0000],
        [0b1110_0000, 0b1010_0000, 0b1110_0000, 0b0010_0000, 0b1110_0000],
        [0b0000_0000, 0b1010_0000, 0b0100_0000, 0b1010_0000, 0b0000_0000]
    ];

    /// <summary>
    /// Byte offsets within a Bgra32 pixel, which is stored blue, green, red, alpha.
    /// </summary>
    private const int B = 0;
    private const int G = 1;
    private const int R = 2;
    private const int A = 3;

    private const int _digitWidth = 3;
    private const int _digitHeight = 5;

    public bool Dpi { get; set; }

    public bool Edge { get; set; }

    public bool Enabled { get; set; }

    /// <summary>
    /// True only when Enabled and at least one overlay flag is set; otherwise Draw returns its
    /// input unchanged, including null.
    /// </summary>
    public bool EnabledAny => Enabled && (Dpi || Edge || Scale || Size);

    public bool Scale { get; set; }

    public bool Size { get; set; }

    public unsafe BitmapSource? Draw(BitmapSource? source, Color scaleBackground, ScaleFactor scaleFactor)
    {
        if (!EnabledAny)
            return source;

        if (source is null)
            return null;

        // Forcing Bgra32 keeps the 4-byte B/G/R/A offsets valid. A source that isn't a
        // WriteableBitmap is copied into a new one.
        source = AdaptiveBitmapDefault.ConvertFormatA(source)!;
        if (source is not WriteableBitmap writeable)
            writeable = new WriteableBitmap(source);

        var width = writeable.PixelWidth;
        var height = writeable.PixelHeight;
        var stride = writeable.BackBufferStride;
        // Bits are rounded up to whole bytes: 32 bits gives 4.
        var bytesPerPixel = (writeable.Format.BitsPerPixel + 7) / 8;

        using (writeable.LockDisposable(dirtyAll: true))
        {
            var buffer = (byte*)writeable.BackBuffer;

            if (Dpi)
            {
                // Fills the top-left quarter with opaque red, e.g. 8×8 pixels on a 32×32 image.
                var kernel = width / 4;
                var line = height / 4;

                for (var y = 0; y < line; y++)
                {
                    for (var x = 0; x < kernel; x++)
                    {
                        var offset = buffer + stride * y + bytesPerPixel * x;
                        offset[B] = 0;
                        offset[G] = 0;
                        offset[R] = 0xFF;
                        offset[A] = 0xFF;
                    }
                }

                var dpi = MediaExtensions.DpiValue2D(writeable).ToDpiValue();
                // An invalid DPI is passed as Zero, which ToPercent turns into -1, so the index-10
                // glyph is drawn instead of digits.
                var drawed = Draw(writeable, Alignment.TopLeft, ToPercent(dpi.IsValid() ? dpi.ToScaleFactor() : ScaleFactor.Zero), Colors.Red, Colors.Cyan);

                // The block grows to the drawn label when the label is larger. E.g. on 32×32 with
                // a three-digit label (12×7), kernel becomes 12 and line stays 8.
                kernel = Math.Max(kernel, drawed.Item1);
                line = Math.Max(line, drawed.Item2);

                // The lower-right quadrant of the block gets alpha 0x7F, starting no higher than
                // row 6 so the label's digit rows 1–5 stay opaque. In the example above this is
                // rows 6–7, columns 6–11.
                for (var y = Math.Max(line / 2, _digitHeight + 1); y < line; y++)
                {
                    for (var x = kernel / 2; x < kernel; x++)
                    {
                        var offset = buffer + stride * y + bytesPerPixel * x;
                        offset[A] = 0x7F;
                    }
                }
            }

            if (Scale)
            {
                // Fills the bottom-right quarter with scaleBackground. The percent is then drawn
                // over it in the bitwise-inverted RGB of that colour with the same alpha, so the
                // digits contrast.
                for (var y = height * 3 / 4; y < height; y++)
                {
                    for (var x = width * 3 / 4; x < width; x++)
                    {
                        var offset = buffer + stride * y + bytesPerPixel * x;
                        offset[B] = scaleBackground.B;
                        offset[G] = scaleBackground.G;
                        offset[R] = scaleBackground.R;
                        offset[A] = scaleBackground.A;
                    }
                }

                Draw(writeable, Alignment.BottomRight, ToPercent(scaleFactor), scaleBackground,
                    Color.FromArgb(scaleBackground.A, (byte)~scaleBackground.R, (byte)~scaleBackground.G,
                        (byte)~scaleBackground.B));
            }

            if (Size)
            {
                // Each label needs up to four digit cells across and two label heights down, so
                // the minimum is 16×14 pixels. Smaller images show the index-10 glyph, or nothing
                // if even that doesn't fit.
                var ok = width >= 4 * (_digitWidth + 1) && height >= 2 * (_digitHeight + 2);
                Draw(writeable, Alignment.TopRight, ok ? width : -1, Colors.White, Colors.Black);
                Draw(writeable, Alignment.BottomLeft, ok ? height : -1, Colors.Black, Colors.White);
            }

            // The edges are drawn right and bottom red, then left green, then top blue, so later
            // lines win at the corners: top-left and top-right end blue, bottom-left green,
            // bottom-right red.
            if (Edge)
            {
                for (var i = 0; i < height; i++)
                {
                    var offset = buffer + stride * i + bytesPerPixel * (width - 1);
                    offset[B] = 0;
                    offset[G] = 0;
                    offset[R] = 0xFF;
                    offset[A] = 0xFF;
                }

                for (var i = 0; i < width; i++)
                {
                    var offset = buffer + stride * (height - 1) + bytesPerPixel * i;
                    offset[B] = 0;
                    offset[G] = 0;
                    offset[R] = 0xFF;
                    offset[A] = 0xFF;
                }

                for (var i = 0; i < height; i++)
                {
                    var offset = buffer + stride * i;
                    offset[B] = 0;
                    offset[G] = 0xFF;
                    offset[R] = 0;
                    offset[A] = 0xFF;
                }

                for (var i = 0; i < width; i++)
                {
                    var offset = buffer + bytesPerPixel * i;
                    offset[B] = 0xFF;
                    offset[G] = 0;
                    offset[R] = 0;
                    offset[A] = 0xFF;
                }
            }
        }

        return writeable;
    }

    /// <summary>
    /// Renders value as a row of glyphs in the given corner, with a background frame and
    /// separators, and returns the label size. It returns (0, 0) and draws nothing if the label
    /// doesn't fit.
    /// </summary>
    private static unsafe (int, int) Draw(WriteableBitmap writeable, Alignment alignment, int value, Color background, Color foreground)
    {
        // Digits are pushed least-significant first, so Pop yields the most-significant first.
        // Zero pushes a single 0, and any negative value pushes only index 10.
        var digits = new Stack<int>();
        if (value < 0)
        {
            digits.Push(10);
        }
        else
        {
            digits.Push(value % 10);
            while (true)
            {
                value /= 10;
                if (value == 0)
                    break;
                digits.Push(value % 10);
            }
        }

        var writeableWidth = writeable.PixelWidth;
        var writeableHeight = writeable.PixelHeight;

        // Each digit takes 3 glyph columns plus one separator or frame column, and the height adds
        // one row above and one below. E.g. 120 is 3 digits, so 12×7 pixels.
        var drawWidth = (_digitWidth + 1) * digits.Count;
        var drawHeigth = _digitHeight + 2;

        var x = -1;
        var y = -1;

        // An axis with no bit set leaves x or y at -1, which the fit check below rejects.
        if ((alignment & Alignment.Left) == Alignment.Left)
            x = 0;
        else if ((alignment & Alignment.Right) == Alignment.Right)
            x = writeableWidth - drawWidth;

        if ((alignment & Alignment.Top) == Alignment.Top)
            y = 0;
        else if ((alignment & Alignment.Bottom) == Alignment.Bottom)
            y = writeableHeight - drawHeigth;

        if (writeableWidth < drawWidth || writeableHeight < drawHeigth || x < 0 || y < 0)
            return new(0, 0);

        var writeableStride = writeable.BackBufferStride;
        var writeableBytesPerPixel = (writeable.Format.BitsPerPixel + 7) / 8;

        var writeableBuffer = (byte*)writeable.BackBuffer;

        // The top and bottom frame rows span the full label width.
        for (var i = 0; i < drawWidth; i++)
        {
            var offset = writeableBuffer + writeableStride * y + writeableBytesPerPixel * (x + i);
            offset[B] = background.B;
            offset[G] = background.G;
            offset[R] = background.R;
            offset[A] = background.A;

            offset = writeableBuffer + writeableStride * (y + drawHeigth - 1) + writeableBytesPerPixel * (x + i);
            offset[B] = background.B;
            offset[G] = background.G;
            offset[R] = background.R;
            offset[A] = background.A;
        }

        // Only the outer side gets a frame column. Left-aligned labels get it at x and start the
        // glyphs one pixel in. Right-aligned labels get it at the last column, which the glyphs
        // leave free because the last glyph has no separator after it (1 + 3n + (n - 1) = 4n).
        if ((alignment & Alignment.Left) == Alignment.Left)
        {
            for (var i = 1; i < drawHeigth - 1; i++)
            {
                var offset = writeableBuffer + writeableStride * (y + i) + writeableBytesPerPixel * x;
                offset[B] = background.B;
                offset[G] = background.G;
                offset[R] = background.R;
                offset[A] = background.A;
            }

            x++;
        }
        else if ((alignment & Alignment.Right) == Alignment.Right)
        {
            for (var i = 1; i < drawHeigth - 1; i++)
            {
                var offset = writeableBuffer + writeableStride * (y + i) +
                             writeableBytesPerPixel * (x + drawWidth - 1);
                offset[B] = background.B;
                offset[G] = background.G;
                offset[R] = background.R;
                offset[A] = background.A;
            }
        }

        y++;

        while (true)
        {
            // Each glyph is a 3×5 Indexed1 bitmap whose palette maps bit 0 to background and bit 1
            // to foreground. It is converted to the target format so its bytes can be copied
            // straight into the buffer.
            var digit = new FormatConvertedBitmap(
                BitmapSource.Create(_digitWidth, _digitHeight, writeable.DpiX, writeable.DpiY, PixelFormats.Indexed1,
                    new BitmapPalette([background, foreground]), _digitData[digits.Pop()], 1), writeable.Format, null, 0);

            // The row stride is rounded up to a 32-bit boundary: 32 bpp × 3 pixels = 96 bits,
            // which gives 12 bytes.
            var digitStride = (digit.Format.BitsPerPixel * _digitWidth + 31 & ~31) / 8;
            for (var i = 0; i < _digitHeight; i++)
                digit.CopyPixels(new(0, i, _digitWidth, 1), (IntPtr)(writeableBuffer + writeableStride * (y + i) + writeableBytesPerPixel * x), digitStride, digitStride);

            if (digits.Count <= 0)
                break;

            // One background column separates adjacent glyphs.
            x += _digitWidth;

            for (var i = 0; i < _digitHeight; i++)
            {
                var offset = writeableBuffer + writeableStride * (y + i) + writeableBytesPerPixel * x;
                offset[B] = background.B;
                offset[G] = background.G;
                offset[R] = background.R;
                offset[A] = background.A;
            }

            x++;
        }

        return new(drawWidth, drawHeigth);
    }

    /// <summary>
    /// Non-positive factors, and results of 100 or more, give -1, which Draw shows as the index-10
    /// glyph; this keeps these labels to at most two digits.
    /// </summary>
    private static int ToPercent(ScaleFactor value)
    {
        if (value <= ScaleFactor.Zero)
            return -1;

        var percent = 10 * value;

        return percent < 100 ? percent : -1;
    }
}
