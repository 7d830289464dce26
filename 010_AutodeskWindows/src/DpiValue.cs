using System;
using System.Globalization;

namespace Autodesk.Windows
{
    /// <summary>
    /// Dots per inch of a screen or an image.
    /// </summary>
    public readonly struct DpiValue : IEquatable<DpiValue>
    {
        private readonly double _value;

        public DpiValue(double value) { _value = value; }

        public static DpiValue Standard { get; } = new DpiValue(96);
        public static DpiValue Invalid { get; } = new DpiValue(0);
        public static DpiValue System => DpiValue2D.System.ToDpiValue();

        public bool IsValid() => DpiValueComparer.Default.IsValid(this);

        /// <summary>
        /// The factor from the standard DPI to this one: 144 gives 1.5.
        /// </summary>
        public ScaleFactor ToScaleFactor() => ToScaleFactor(Standard);

        /// <summary>
        /// The factor that takes an image made at <paramref name="source"/> to this DPI.
        /// </summary>
        public ScaleFactor ToScaleFactor(DpiValue source) => new ScaleFactor(_value / source._value);

        public static explicit operator DpiValue(double value) => new DpiValue(value);
        public static implicit operator double(DpiValue value) => value._value;

        public bool Equals(DpiValue other) => _value.Equals(other._value);
        public override bool Equals(object obj) => obj is DpiValue other && Equals(other);
        public override int GetHashCode() => _value.GetHashCode();
        public override string ToString() => _value.ToString(CultureInfo.InvariantCulture);
    }
}
