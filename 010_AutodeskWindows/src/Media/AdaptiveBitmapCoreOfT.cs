/*
 * Collects candidate frames grouped by pixel size and, within a size, keyed by DPI, then renders
 * one bitmap for the system DPI. Frames with an invalid size or DPI are ignored. Only the first
 * size group added is consulted when rendering.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace Autodesk.Windows.Media
{
    internal class AdaptiveBitmapCore<T> where T : class
    {
        /// <summary>
        /// True only when _collection is null; Add and Get then return at once.
        /// </summary>
        public bool IsSealed
        {
            get { return _collection is null; }
        }
        public T CurrentBitmap { get; private set; }
        public ScaleFactor CurrentScale { get; private set; }

        protected void Add(IFrame frame)
        {
            if (IsSealed) { return; }
            Size size = frame.Size;
            if (!AdaptiveBitmapDefault.Size.IsValid(size)) { return; }
            DpiValue dpi = frame.Dpi;
            if (!dpi.IsValid()) { return; }
            DpiCollection list = _collection.FirstOrDefault(i => AdaptiveBitmapDefault.Size.Equals(i.Size, size));
            if (list is null)
            {
                list = new DpiCollection(size);
                _collection.Add(list);
            }
            IFrame item = list.TryGetValueOrDefault(dpi);
            if (item is null)
            {
                list.Add(dpi, frame);
            }
            else if (frame.Format.BitsPerPixel > item.Format.BitsPerPixel)
            {
                // A later frame replaces the stored one only with strictly more bits per pixel; on
                // a tie the first added stays.
                list[dpi] = frame;
            }
        }
        public void Get()
        {
            if (IsSealed) { return; }
            // Renders once; after a non-null result further calls do nothing, but a null result is
            // retried on the next call.
            if (CurrentBitmap is not null) { return; }
            CurrentBitmap = Get(DpiValue.System);
        }

        private T Get(DpiValue dpi)
        {
            if (_collection.Count == 0) { return default(T); }
            KeyValuePair<DpiValue, IFrame> target = _collection[0].Get(dpi);
            if (target.Value is null) { return default(T); }
            // A matching DPI returns the frame unscaled with scale One; otherwise the scale is
            // derived from both DPIs.
            if (AdaptiveBitmapDefault.Dpi.Equals(dpi, target.Key))
            {
                CurrentScale = ScaleFactor.One;
                return target.Value.Get();
            }
            CurrentScale = dpi.ToScaleFactor(target.Key);
            return target.Value.Get(CurrentScale, dpi);
        }

        private sealed class DpiCollection : SortedDictionary<DpiValue, IFrame>
        {
            public DpiCollection(Size size)
                : base(AdaptiveBitmapDefault.DpiReverse)
            {
                Size = size;
            }

            public Size Size { get; }

            /// <summary>
            /// Returns the last entry, in the comparer's order, whose key the requested DPI does
            /// not sort before; if the request sorts before every key, the first entry is still
            /// returned, and an empty set gives DpiValue.Invalid with a null frame.
            /// </summary>
            public KeyValuePair<DpiValue, IFrame> Get(DpiValue dpi)
            {
                KeyValuePair<DpiValue, IFrame> source = new KeyValuePair<DpiValue, IFrame>(DpiValue.Invalid, null);
                foreach (KeyValuePair<DpiValue, IFrame> target in this)
                {
                    if (source.Value is not null && Comparer.Compare(dpi, target.Key) < 0)
                    {
                        break;
                    }
                    source = target;
                }
                return source;
            }
        }
        private sealed class SizeCollection : List<DpiCollection>
        {
            public SizeCollection()
                : base(1)
            {
            }
        }

        protected interface IFrame
        {
            DpiValue Dpi { get; }
            PixelFormat Format { get; }
            Size Size { get; }

            T Get();
            T Get(ScaleFactor scale, DpiValue dpi);
        }

        private SizeCollection _collection = new SizeCollection();
    }
}
