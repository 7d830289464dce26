// Stand-in for the CAD system: its ribbon window. There is none here (the ribbon items are made and
// acted on without a window, see the runner's --ribbon), so the palette set is null.
namespace Autodesk.AutoCAD.Ribbon
{
    public static class RibbonServices
    {
        public static RibbonPaletteSet RibbonPaletteSet { get; internal set; }
    }
}
