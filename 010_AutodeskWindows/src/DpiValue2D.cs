using System;
using System.Drawing;

namespace Autodesk.Windows
{
    /// <summary>
    /// Horizontal and vertical dots per inch.
    /// </summary>
    public readonly struct DpiValue2D
    {
        public DpiValue2D(DpiValue x, DpiValue y)
        {
            X = x;
            Y = y;
        }

        public DpiValue2D(DpiValue value) : this(value, value) { }

        public DpiValue X { get; }
        public DpiValue Y { get; }

        public static DpiValue2D Standard { get; } = new DpiValue2D(DpiValue.Standard);

        /// <summary>
        /// The screen's DPI, read once from a screen graphics context.
        /// </summary>
        public static DpiValue2D System => _system.Value;

        private static readonly Lazy<DpiValue2D> _system = new Lazy<DpiValue2D>(() =>
        {
            using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
                return new DpiValue2D((DpiValue)graphics.DpiX, (DpiValue)graphics.DpiY);
        });

        public bool IsValid(DpiValueComparer comparer) => comparer.IsValid(X) && comparer.IsValid(Y);

        public DpiValue ToDpiValue() => ToDpiValue(DpiValueComparer.Default);

        /// <summary>
        /// The larger of the two under the comparer.
        /// </summary>
        public DpiValue ToDpiValue(DpiValueComparer comparer) => comparer.Compare(X, Y) >= 0 ? X : Y;

        public ScaleFactor2D ToScaleFactor() => new ScaleFactor2D(X.ToScaleFactor(), Y.ToScaleFactor());
    }
}
