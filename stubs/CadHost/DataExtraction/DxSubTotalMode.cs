// Stand-in for the CAD system: the footer (total) of a report column.
namespace Autodesk.AutoCAD.DataExtraction
{
    public enum DxSubTotalMode
    {
        kNone = 0,
        kSum = 1,
        kMax = 2,
        kMin = 3,
        kAverage = 4
    }
}
