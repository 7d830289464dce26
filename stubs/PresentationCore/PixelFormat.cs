// Stands in for WPF's System.Windows.Media.PixelFormat (PresentationCore), which Mono lacks:
// a format's identity and its bits per pixel.
namespace System.Windows.Media
{
    public struct PixelFormat : IEquatable<PixelFormat>
    {
        private readonly int _id;

        internal PixelFormat(int id, int bitsPerPixel)
        {
            _id = id;
            BitsPerPixel = bitsPerPixel;
        }

        public int BitsPerPixel { get; }

        public static bool operator ==(PixelFormat left, PixelFormat right) => left._id == right._id;
        public static bool operator !=(PixelFormat left, PixelFormat right) => left._id != right._id;

        public bool Equals(PixelFormat other) => _id == other._id;
        public override bool Equals(object obj) => obj is PixelFormat other && Equals(other);
        public override int GetHashCode() => _id;
    }
}
