// Stand-in for the CAD system: what a table cell holds.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum CellContentTypes
    {
        Unknown = 0,
        Value = 1,
        Field = 2,
        Block = 4,
    }
}
