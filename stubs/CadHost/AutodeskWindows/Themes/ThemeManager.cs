// Stand-in for the CAD system: the colour theme of its palettes and their images (the host's WPF ribbon
// library). The theme follows COLORTHEME (0 dark, 1 light); there are no theme images here.
namespace Autodesk.Windows.Themes
{
    public class ThemeManager
    {
        public static ThemeManager Instance { get; } = new ThemeManager();

        public static PaletteSettings PaletteSettings { get; } = new PaletteSettings();

        private static ImageSources imageSources;

        /// <summary>Made when first asked for (its images need WPF, which Mono lacks).</summary>
        public static ImageSources ImageSources => imageSources ?? (imageSources = new ImageSources());

        public PaletteTheme CurrentPaletteTheme => new PaletteTheme(System.Convert.ToInt16(
            Autodesk.AutoCAD.ApplicationServices.Application.UIBindings.SystemVariables["COLORTHEME"].Value) == (short)Autodesk.AutoCAD.Windows.Data.ColorThemeEnum.ColorThemeDark);
    }
}
