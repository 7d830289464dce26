// Stand-in for the CAD system: the palette set that holds its ribbon.
namespace Autodesk.AutoCAD.Ribbon
{
    public class RibbonPaletteSet : Autodesk.AutoCAD.Windows.PaletteSet
    {
        internal RibbonPaletteSet()
        {
        }

        public Autodesk.Windows.RibbonControl RibbonControl { get; } = new Autodesk.Windows.RibbonControl();

        public Autodesk.Internal.Windows.RibbonDock DockState { get; set; } = Autodesk.Internal.Windows.RibbonDock.Top;
    }
}
