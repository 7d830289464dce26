// Stands in for WPF's System.Windows.Media.PixelFormats (PresentationCore), which Mono lacks:
// the formats that part 010 maps to and from System.Drawing's.
namespace System.Windows.Media
{
    /// <summary>
    /// Holds only some of WPF's formats; others such as Gray8, Indexed2 and BlackWhite are absent
    /// here.
    /// </summary>
    public static class PixelFormats
    {
        public static PixelFormat Default { get; } = new PixelFormat(0, 0);
        public static PixelFormat Indexed1 { get; } = new PixelFormat(1, 1);
        public static PixelFormat Indexed4 { get; } = new PixelFormat(2, 4);
        public static PixelFormat Indexed8 { get; } = new PixelFormat(3, 8);
        public static PixelFormat Gray16 { get; } = new PixelFormat(4, 16);
        public static PixelFormat Bgr555 { get; } = new PixelFormat(5, 16);
        public static PixelFormat Bgr565 { get; } = new PixelFormat(6, 16);
        public static PixelFormat Bgr24 { get; } = new PixelFormat(7, 24);
        public static PixelFormat Bgr32 { get; } = new PixelFormat(8, 32);
        public static PixelFormat Bgra32 { get; } = new PixelFormat(9, 32);
        public static PixelFormat Pbgra32 { get; } = new PixelFormat(10, 32);
        public static PixelFormat Rgb48 { get; } = new PixelFormat(11, 48);
        public static PixelFormat Rgba64 { get; } = new PixelFormat(12, 64);
        public static PixelFormat Prgba64 { get; } = new PixelFormat(13, 64);
    }
}
