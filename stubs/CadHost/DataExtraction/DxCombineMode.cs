// Stand-in for the CAD system: how a column takes part when identical rows are combined.
namespace Autodesk.AutoCAD.DataExtraction
{
    public enum DxCombineMode
    {
        kUsedAsGroupBy = 0,
        kSum = 1,
        blockNameOrderAgg = 2
    }
}
