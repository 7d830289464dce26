/*
 * Pairs two ScaleFactor values, one per axis, with value equality. A single factor converts
 * implicitly into an equal pair, and System derives its factors from the screen DPI.
 */
using System;

namespace Autodesk.Windows
{
    /// <summary>
    /// A horizontal and a vertical scale factor.
    /// </summary>
    public readonly struct ScaleFactor2D : IEquatable<ScaleFactor2D>
    {
        public ScaleFactor2D(double x, double y)
        {
            X = new ScaleFactor(x);
            Y = new ScaleFactor(y);
        }

        public ScaleFactor X { get; }
        public ScaleFactor Y { get; }

        public static ScaleFactor2D One { get; } = new ScaleFactor2D(1, 1);

        /// <summary>
        /// The screen's DPI against the standard 96.
        /// </summary>
        public static ScaleFactor2D System => DpiValue2D.System.ToScaleFactor();

        /// <summary>
        /// The ScaleFactor is passed where the constructor takes doubles, so it converts to double
        /// here.
        /// </summary>
        public static implicit operator ScaleFactor2D(ScaleFactor factor) => new ScaleFactor2D(factor, factor);

        public static bool operator ==(ScaleFactor2D left, ScaleFactor2D right) => left.Equals(right);
        public static bool operator !=(ScaleFactor2D left, ScaleFactor2D right) => !left.Equals(right);

        public bool Equals(ScaleFactor2D other) => X == other.X && Y == other.Y;
        public override bool Equals(object obj) => obj is ScaleFactor2D other && Equals(other);
        /// <summary>
        /// Multiplying Y's hash by 397 gives (1, 2) and (2, 1) different hashes, which a plain XOR
        /// would not.
        /// </summary>
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397);
        public override string ToString() => $"{X}, {Y}";
    }
}
