/*
 * Turns byte arrays, streams, resource entries and URIs into System.Drawing bitmaps and icons.
 * Byte arrays are wrapped in a MemoryStream, streams are decoded into a Bitmap, and resource
 * entries are matched by runtime type. Each decoded bitmap then goes through a fresh
 * DrawingAdaptiveBitmapCore, which receives one frame per image page from the nested Wrapper, and
 * the result is copied out. URIs go through Media.AdaptiveBitmap instead. Each Icon overload
 * builds the bitmap first, converts it with ToIcon and disposes the intermediate bitmap.
 */
using Autodesk.Windows.Interop;
using Autodesk.Windows.Media;
using System;
using System.Buffers;
using System.Collections.Generic;
using System.IO;

namespace Autodesk.Windows.Forms
{
    using Drawing = global::System.Drawing;

    public static class AdaptiveImage
    {
        public static Drawing.Bitmap? Bitmap
            (byte[] buffer)
        {
            // The stream is closed as soon as decoding returns. This works only because the
            // private overload hands back a copy that no longer depends on the stream.
            using (MemoryStream stream = new(buffer))
                return Bitmap(stream);
        }

        public static Drawing.Bitmap? Bitmap
            (Stream stream)
        {
            using (Drawing.Bitmap image = new(stream))
                return Bitmap(image);
        }

        public static Drawing.Bitmap? Bitmap
            (global::System.Resources.ResourceManager resource, string name)
        {
            // A null resource manager, a missing entry and an entry of any other type all fall
            // through to the null return.
            var resObject = resource?.GetObject(name);
            switch (resObject)
            {
                case Drawing.Bitmap bitmap:
                    // The resource object is disposed once the copy is made, so the caller
                    // receives only the returned bitmap.
                    using (bitmap)
                        return Bitmap(bitmap);
                case Drawing.Icon icon:
                    using (icon)
                    using (Drawing.Bitmap image = icon.ToBitmap())
                    {
                        // ICON 載入 BITMAP 後，DPI 會偏移
                        image.SetResolution(DpiValue2D.Standard);
                        return Bitmap(image);
                    }
                case byte[] buffer:
                    return Bitmap(buffer);
            }

            return null;
        }

        /// <summary>
        /// Adds every page of the bitmap to a new core as frames, calls Get(), and then reads
        /// CurrentBitmap, which the ! operator assumes is set after that call.
        /// </summary>
        private static Drawing.Bitmap Bitmap(Drawing.Bitmap bitmap)
        {
            DrawingAdaptiveBitmapCore core = new();
            core.Add(bitmap);
            core.Get();

            // 不能直接傳回暫時影像的控制代碼，必須複製一份
            return new Drawing.Bitmap(core.CurrentBitmap!);
        }

        public static Drawing.Bitmap? Bitmap
            (Uri uri)
        {
            Media.AdaptiveBitmap bitmap = new(uri);
            return bitmap.ToSDBitmap();
        }

        public static Drawing.Icon? Icon
            (byte[] buffer)
        {
            // A null bitmap yields a null icon. ToIcon returns a cloned icon, so disposing the
            // bitmap here does not affect the result.
            using (Drawing.Bitmap? bitmap = Bitmap(buffer))
                return bitmap?.ToIcon();
        }

        public static Drawing.Icon? Icon
            (Stream stream)
        {
            using (Drawing.Bitmap? bitmap = Bitmap(stream))
                return bitmap?.ToIcon();
        }

        public static Drawing.Icon? Icon
            (global::System.Resources.ResourceManager resource, string name)
        {
            using (Drawing.Bitmap? bitmap = Bitmap(resource, name))
                return bitmap?.ToIcon();
        }

        public static Drawing.Icon? Icon
            (Uri uri)
        {
            using (Drawing.Bitmap? bitmap = Bitmap(uri))
                return bitmap?.ToIcon();
        }
    }

    /// <summary>
    /// 實作自適應位元圖
    /// </summary>
    internal sealed class DrawingAdaptiveBitmapCore
        : AdaptiveBitmapCore<Drawing.Bitmap>
    {
        public void Add(Drawing.Bitmap bitmap)
        {
            foreach (IFrame item in
                Wrapper.Frames(bitmap))
                base.Add(item);
        }

        /// <summary>
        /// Shares one bitmap among all frames of an image and remembers which page is active, so a
        /// page switch happens only when a different frame is read.
        /// </summary>
        private sealed class Wrapper
        {
            private readonly Drawing.Bitmap _bitmap;
            private int _index = 0;

            private Wrapper(Drawing.Bitmap source)
            {
                _bitmap = source;
            }

            public static IEnumerable<IFrame> Frames
                (Drawing.Bitmap source)
            {
                Wrapper wrapper = new(source);
                for (int i = 0; i
                    < source.GetFrameCount(_dimension); i++)
                    yield return new Frame(wrapper, i);
            }

            private static readonly Drawing.Imaging.FrameDimension
                _dimension = Drawing.Imaging.FrameDimension.Page;

            private sealed class Frame : IFrame
            {
                public Frame(Wrapper wrapper, int index)
                {
                    Wrapper = wrapper;
                    Index = index;
                }

                public Wrapper Wrapper { get; }
                public int Index { get; }

                public Drawing.Bitmap Source
                {
                    get
                    {
                        // 使用 AdaptiveBitmap 前提即容許修改影像來源
                        if (Wrapper._index != Index)
                        {
                            // Selecting the page changes the shared bitmap. Reading any property
                            // of another frame therefore changes what an earlier returned Source
                            // shows, so frames of one wrapper must not be used concurrently.
                            Wrapper._bitmap.SelectActiveFrame
                                (_dimension, Index);
                            Wrapper._index = Index;
                        }

                        return Wrapper._bitmap;
                    }
                }
                public DpiValue Dpi
                    => Source.DpiValue();

                public global::System.Windows.Media.PixelFormat Format
                    => Source.PixelFormat.ToSWMPixelFormat();

                public global::System.Windows.Size Size
                {
                    get
                    {
                        // When IsValid accepts the DPI against AdaptiveBitmapDefault.Dpi, the
                        // pixel size is converted back through the factor derived from that DPI
                        // (ScaleFactorAction.Restore). Otherwise the pixel size is reported
                        // unchanged.
                        DpiValue2D dpi = Source.DpiValue2D();
                        return dpi.IsValid(AdaptiveBitmapDefault.Dpi)
                            ? dpi.ToScaleFactor()
                                .Scale(Source.Size, ScaleFactorAction.Restore)
                                .ToSWSize()
                            : Source.Size.ToSWSize();
                    }
                }

                /// <summary>
                /// Returns the shared bitmap itself with this frame's page active, not a copy.
                /// </summary>
                public Drawing.Bitmap Get()
                {
                    return Source;
                }

                public Drawing.Bitmap Get(ScaleFactor scale, DpiValue dpi)
                {
                    // Resamples the current page to the scaled size and stamps the same DPI on
                    // both axes. The caller owns the new bitmap.
                    Drawing.Bitmap image = new(Source,
                        scale.Scale(Source.Size));
                    image.SetResolution(dpi, dpi);
                    return image;
                }
            }
        }
    }
}
