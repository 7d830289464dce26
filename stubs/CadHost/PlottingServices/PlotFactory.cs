// Stand-in for the CAD system: its plotting namespace, which part 026 imports; there is no plotter (nothing in it is called).
namespace Autodesk.AutoCAD.PlottingServices
{
    public static class PlotFactory
    {
    }
}
