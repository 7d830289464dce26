// Stand-in for the CAD system: the values of the COLORTHEME system variable (any other value is the light theme).
namespace Autodesk.AutoCAD.Windows.Data
{
    public enum ColorThemeEnum : short
    {
        ColorThemeDark = 0,
    }
}
