// Stand-in for the CAD system: a palette colour theme (the host's WPF ribbon library).
namespace Autodesk.Windows.Themes
{
    public class PaletteTheme
    {
        internal PaletteTheme(bool isDark)
        {
            IsDark = isDark;
        }

        public bool IsDark { get; }
    }
}
