/*
 * Exposes a WPF BitmapSource whose pixels come from a stream or URI, choosing among the decoded
 * frames the one suited to the system DPI. Setting StreamSource or UriSource runs a change
 * callback that fills an AdaptiveBitmapCore, asks it for the current bitmap and scale, passes both
 * through AdaptiveBitmapDefault.Marker.Draw and stores the result in _source, to which every
 * BitmapSource member forwards. URI results are shared through a static weak-reference cache,
 * while stream results are rebuilt on each set.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Markup;

namespace Autodesk.Windows.Media
{
    public sealed class AdaptiveBitmap : BitmapSource, IUriContext
    {
        public AdaptiveBitmap()
        {
            _source = new BitmapImage();
        }

        public AdaptiveBitmap(Stream streamSource)
        {
            StreamSource = streamSource;
        }

        public AdaptiveBitmap(Uri uriSource)
        {
            UriSource = uriSource;
        }

        /// <summary>
        /// Handlers are discarded on add and remove, so subscribers are never called.
        /// </summary>
        public override event EventHandler<ExceptionEventArgs> DecodeFailed
        {
            add { }
            remove { }
        }
        /// <summary>
        /// Read only when UriSource changes, so it must be set before UriSource for a relative URI
        /// to be resolved against it.
        /// </summary>
        public Uri BaseUri { get; set; }
        public override double DpiX { get { return _source.DpiX; } }
        public override double DpiY { get { return _source.DpiY; } }
        public override PixelFormat Format { get { return _source.Format; } }
        public override BitmapPalette Palette { get { return _source.Palette; } }
        public override int PixelHeight { get { return _source.PixelHeight; } }
        public override int PixelWidth { get { return _source.PixelWidth; } }

        public Stream StreamSource
        {
            get { return (Stream)GetValue(StreamSourceProperty); }
            set { SetValue(StreamSourceProperty, value); }
        }
        public Uri UriSource
        {
            get { return (Uri)GetValue(UriSourceProperty); }
            set { SetValue(UriSourceProperty, value); }
        }
        /// <summary>
        /// Freezable copies start from a parameterless instance, whose _source is an empty
        /// BitmapImage.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new AdaptiveBitmap();
        }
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
        /// <summary>
        /// Maps resolved URIs to weak references, so an entry does not keep its bitmap alive.
        /// </summary>
        private static class Cache
        {
            public static void Add(Uri uri, BitmapSource bitmap)
            {
                _cache[uri] = new WeakReference<BitmapSource>(bitmap);
            }
            public static BitmapSource Get(Uri uri)
            {
                WeakReference<BitmapSource> item = _cache.TryGetValueOrDefault(uri);
                if (item is null) { return null; }
                if (item.TryGetTarget(out BitmapSource bitmap)) { return bitmap; }
                // The target has been collected, so the dead entry is dropped and the caller
                // rebuilds the bitmap.
                _cache.Remove(uri);
                return null;
            }

            private static readonly Dictionary<Uri, WeakReference<BitmapSource>> _cache = new Dictionary<Uri, WeakReference<BitmapSource>>();
        }
        public static readonly DependencyProperty StreamSourceProperty = DependencyProperty.Register(
            nameof(StreamSource), typeof(Stream), typeof(AdaptiveBitmap),
            new FrameworkPropertyMetadata(new PropertyChangedCallback((d, e) => ((AdaptiveBitmap)d).OnStreamSourceChanged(e))));
        public static readonly DependencyProperty UriSourceProperty = DependencyProperty.Register(
            nameof(UriSource), typeof(Uri), typeof(AdaptiveBitmap),
            new FrameworkPropertyMetadata(new PropertyChangedCallback((d, e) => ((AdaptiveBitmap)d).OnUriSourceChanged(e))));

        private BitmapSource _source;

        private void OnStreamSourceChanged(DependencyPropertyChangedEventArgs e)
        {
            Stream source = (Stream)e.NewValue;
            // Clearing the source leaves an empty BitmapImage rather than null, so the forwarding
            // members still have an object to read.
            if (source is null)
            {
                _source = new BitmapImage();
                return;
            }
            AdaptiveBitmapCore core = new AdaptiveBitmapCore();
            core.Add(source);
            // Get picks the frame for the system DPI and sets CurrentBitmap and CurrentScale,
            // which are read on the next line.
            core.Get();
            _source = AdaptiveBitmapDefault.Marker.Draw(core.CurrentBitmap, Colors.Cyan, core.CurrentScale);
        }
        private void OnUriSourceChanged(DependencyPropertyChangedEventArgs e)
        {
            Uri source = (Uri)e.NewValue;
            if (source is null)
            {
                _source = new BitmapImage();
                return;
            }
            if (BaseUri is not null)
            {
                // A relative UriSource is combined with BaseUri, and the combined URI is also the
                // cache key, so the same relative path under different bases gives separate
                // entries.
                source = new Uri(BaseUri, source);
            }
            // A live cached bitmap skips decoding entirely; only a miss decodes, marks and stores
            // a new result.
            BitmapSource bitmap = Cache.Get(source);
            if (bitmap is null)
            {
                AdaptiveBitmapCore core = new AdaptiveBitmapCore();
                core.Add(source);
                core.Get();
                bitmap = AdaptiveBitmapDefault.Marker.Draw(core.CurrentBitmap, Colors.Cyan, core.CurrentScale);
                Cache.Add(source, bitmap);
            }
            _source = bitmap;
        }
    }
}
