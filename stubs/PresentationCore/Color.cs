// Stands in for WPF's System.Windows.Media.Color (PresentationCore), which Mono lacks: an sRGB colour
// with alpha.
namespace System.Windows.Media
{
    public struct Color : IEquatable<Color>
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b) => new Color { A = a, R = r, G = g, B = b };
        public static Color FromRgb(byte r, byte g, byte b) => FromArgb(0xFF, r, g, b);

        /// <summary>
        /// Only Equals compares colours here, since unlike WPF no == or != operator is defined.
        /// </summary>
        public bool Equals(Color other) => A == other.A && R == other.R && G == other.G && B == other.B;
        public override bool Equals(object obj) => obj is Color other && Equals(other);
        public override int GetHashCode() => (A << 24) | (R << 16) | (G << 8) | B;
    }
}
