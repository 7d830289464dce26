// Stand-in for the CAD system: what a table cell style is for.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum CellClass
    {
        Data = 1,
        Label = 2
    }
}
