/*
 * Adapts the generic frame selector to WPF bitmaps: streams and URIs are decoded with
 * BitmapDecoder, and every decoded frame is wrapped in Frame and added as a candidate.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Autodesk.Windows.Media
{
    internal sealed class AdaptiveBitmapCore : AdaptiveBitmapCore<BitmapSource>
    {
        public void Add(BitmapDecoder decoder)
        {
            foreach (BitmapFrame frame in decoder.Frames)
            {
                Add(new Frame(frame));
            }
        }
        public void Add(Stream stream)
        {
            // PreservePixelFormat keeps each frame's own format, so the bit depths compared when
            // two frames share a size and DPI are the real ones.
            Add(BitmapDecoder.Create(stream, BitmapCreateOptions.PreservePixelFormat | BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.Default));
        }
        public void Add(Uri uri)
        {
            Add(BitmapDecoder.Create(uri, BitmapCreateOptions.PreservePixelFormat | BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.Default));
        }

        private sealed class Frame : IFrame
        {
            public Frame(BitmapSource source)
            {
                Source = source;
            }

            public BitmapSource Source { get; }

            public DpiValue Dpi { get { return Source.DpiValue(); } }
            public PixelFormat Format { get { return Source.Format; } }
            public Size Size { get { return Source.Size(); } }

            public BitmapSource Get()
            {
                return AdaptiveBitmapDefault.ConvertFormat(Source);
            }
            public BitmapSource Get(ScaleFactor scale, DpiValue dpi)
            {
                // A non-native DPI is served by resizing the frame with the scale as a
                // ScaleTransform, then passing the result and the requested DPI to ConvertDpi.
                return AdaptiveBitmapDefault.ConvertDpi(new TransformedBitmap(Source, scale.ToScaleTransform()), new DpiValue2D(dpi));
            }
        }
    }
}
