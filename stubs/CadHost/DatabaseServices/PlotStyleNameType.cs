// Stand-in for the CAD system: how an object's plot style is given.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PlotStyleNameType
    {
        PlotStyleNameByLayer = 0,
        PlotStyleNameByBlock = 1,
        PlotStyleNameIsDictDefault = 2,
        PlotStyleNameById = 3,
        IndexType = 4,
        NamedPlotStyle = 5,
    }
}
