using System;
using System.Collections.Generic;
using System.Windows;

namespace Autodesk.Windows
{
    /// <summary>
    /// Compares image sizes by whole units, so 16 and 15.99 are one size.
    /// </summary>
    public sealed class SizeComparer : IEqualityComparer<Size>
    {
        public static SizeComparer Default { get; } = new SizeComparer();

        private static double Key(double value) => Math.Round(value, MidpointRounding.AwayFromZero);

        public bool Equals(Size x, Size y) => Key(x.Width) == Key(y.Width) && Key(x.Height) == Key(y.Height);

        public int GetHashCode(Size size) => Key(size.Width).GetHashCode() ^ (Key(size.Height).GetHashCode() * 397);

        /// <summary>
        /// A usable size is at least one unit each way; the empty size is not.
        /// </summary>
        public bool IsValid(Size size) => !size.IsEmpty && Key(size.Width) >= 1 && Key(size.Height) >= 1
            && !double.IsInfinity(size.Width) && !double.IsInfinity(size.Height);
    }
}
