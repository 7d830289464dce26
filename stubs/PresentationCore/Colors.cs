// Stands in for WPF's System.Windows.Media.Colors (PresentationCore), which Mono lacks: the named
// colours that part 010's bitmap marker uses.
namespace System.Windows.Media
{
    public static class Colors
    {
        public static Color Black => Color.FromRgb(0x00, 0x00, 0x00);
        public static Color Cyan => Color.FromRgb(0x00, 0xFF, 0xFF);
        public static Color Red => Color.FromRgb(0xFF, 0x00, 0x00);
        public static Color White => Color.FromRgb(0xFF, 0xFF, 0xFF);
    }
}
