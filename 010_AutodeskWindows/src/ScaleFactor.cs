/*
 * Wraps a double scale factor with helpers that multiply or divide numbers by it under a chosen
 * rounding, plus comparisons and conversions. Both Scale overloads go through Apply and then
 * Round, so the action and the rounding are independent choices.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Markup;

namespace Autodesk.Windows
{
    /// <summary>
    /// Selects Apply's operation; any value other than Restore multiplies.
    /// </summary>
    public enum ScaleFactorAction
    {
        Scale,
        Restore
    }
    public enum ScaleFactorReduction
    {
        Average,
        Max,
        Min,
        X,
        Y
    }
    /// <summary>
    /// None, and any value outside the listed cases, leaves the result unrounded in Round.
    /// </summary>
    public enum ScaleFactorRounding
    {
        None,
        Ceiling,
        Floor,
        RoundAwayFromZero,
        RoundToEven,
        Truncate
    }

    /// <summary>
    /// A scale factor, such as 1.5 for 144 DPI against the standard 96.
    /// </summary>
    public readonly struct ScaleFactor : IEquatable<ScaleFactor>, IComparable<ScaleFactor>
    {
        private readonly double _value;

        /// <summary>
        /// Any double is accepted; with Zero, Restore divides by zero and yields infinity or NaN
        /// before rounding and casting.
        /// </summary>
        public ScaleFactor(double value) { _value = value; }

        public static ScaleFactor One { get; } = new ScaleFactor(1);
        public static ScaleFactor Zero { get; } = new ScaleFactor(0);

        public double ToDouble() => _value;

        /// <summary>
        /// The default rounds halves away from zero, so 2.5 becomes 3 rather than the 2 that
        /// RoundToEven gives.
        /// </summary>
        public int ToInt32(ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => (int)Round(_value, rounding);

        public float ToSingle(ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => (float)Round(_value, rounding);

        /// <summary>
        /// Restore divides by the factor, so it undoes a Scale: 24 at 1.5 restores to 16.
        /// </summary>
        public int Scale(int value, ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => (int)Round(Apply(value, action), rounding);

        /// <summary>
        /// Unlike the int overload, this defaults to no rounding: 10 at 1.25 gives 12.5.
        /// </summary>
        public float Scale(float value, ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => (float)Round(Apply(value, action), rounding);

        private double Apply(double value, ScaleFactorAction action)
            => action == ScaleFactorAction.Restore ? value / _value : value * _value;

        private static double Round(double value, ScaleFactorRounding rounding)
        {
            switch (rounding)
            {
                case ScaleFactorRounding.Ceiling: return Math.Ceiling(value);
                case ScaleFactorRounding.Floor: return Math.Floor(value);
                case ScaleFactorRounding.RoundAwayFromZero: return Math.Round(value, MidpointRounding.AwayFromZero);
                case ScaleFactorRounding.RoundToEven: return Math.Round(value, MidpointRounding.ToEven);
                // Truncate drops toward zero, so -1.7 gives -1, where Floor gives -2.
                case ScaleFactorRounding.Truncate: return Math.Truncate(value);
                default: return value;
            }
        }

        /// <summary>
        /// Scales a whole number, dropping the fraction: 25 at 1.5 gives 37.
        /// </summary>
        public static int operator *(int value, ScaleFactor factor) => (int)(value * factor._value);

        /// <summary>
        /// Lets a factor be used directly in double arithmetic.
        /// </summary>
        public static implicit operator double(ScaleFactor factor) => factor._value;

        /// <summary>
        /// The operators use double comparison, so NaN is unequal to itself here, while Equals uses
        /// double.Equals, where NaN equals NaN.
        /// </summary>
        public static bool operator ==(ScaleFactor left, ScaleFactor right) => left._value == right._value;
        public static bool operator !=(ScaleFactor left, ScaleFactor right) => left._value != right._value;
        public static bool operator <(ScaleFactor left, ScaleFactor right) => left._value < right._value;
        public static bool operator >(ScaleFactor left, ScaleFactor right) => left._value > right._value;
        public static bool operator <=(ScaleFactor left, ScaleFactor right) => left._value <= right._value;
        public static bool operator >=(ScaleFactor left, ScaleFactor right) => left._value >= right._value;

        /// <summary>
        /// NaN sorts before every other value.
        /// </summary>
        public int CompareTo(ScaleFactor other) => _value.CompareTo(other._value);
        public bool Equals(ScaleFactor other) => _value.Equals(other._value);
        public override bool Equals(object obj) => obj is ScaleFactor other && Equals(other);
        public override int GetHashCode() => _value.GetHashCode();
        /// <summary>
        /// Invariant culture keeps the decimal point, so 1.5 prints as 1.5 in any locale.
        /// </summary>
        public override string ToString() => _value.ToString(CultureInfo.InvariantCulture);
    }
}
