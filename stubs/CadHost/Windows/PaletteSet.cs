// Stand-in for the CAD system: a palette window (no window here: its settings are kept).
namespace Autodesk.AutoCAD.Windows
{
    public class PaletteSet
    {
        public bool KeepFocus { get; set; }
    }
}
