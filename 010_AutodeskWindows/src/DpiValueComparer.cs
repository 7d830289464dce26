using System;
using System.Collections.Generic;

namespace Autodesk.Windows
{
    /// <summary>
    /// Compares DPI values by whole dots, so the small drift that image loading leaves (95.99 for
    /// 96) counts as equal.
    /// </summary>
    public sealed class DpiValueComparer : Comparer<DpiValue>, IEqualityComparer<DpiValue>
    {
        public static new DpiValueComparer Default { get; } = new DpiValueComparer();

        private static double Key(DpiValue value) => Math.Round((double)value, MidpointRounding.AwayFromZero);

        public override int Compare(DpiValue x, DpiValue y) => Key(x).CompareTo(Key(y));

        public bool Equals(DpiValue x, DpiValue y) => Compare(x, y) == 0;

        public int GetHashCode(DpiValue value) => Key(value).GetHashCode();

        /// <summary>
        /// A usable DPI is at least one whole dot per inch.
        /// </summary>
        public bool IsValid(DpiValue value) => Key(value) >= 1 && !double.IsInfinity(value);

        /// <summary>
        /// The same order reversed, highest DPI first.
        /// </summary>
        public Comparer<DpiValue> ToReverse() => Comparer<DpiValue>.Create((x, y) => Compare(y, x));
    }
}
