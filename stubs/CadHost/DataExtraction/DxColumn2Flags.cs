// Stand-in for the CAD system: the kind and state of a report column.
namespace Autodesk.AutoCAD.DataExtraction
{
    [System.Flags]
    public enum DxColumn2Flags
    {
        None = 0,
        kHidden = 1,
        /// <summary>A column merged in from an external data link.</summary>
        DataLinkColMask = 2,
        kNewIdentical = 4,
        kFormula = 16,
        blockNameVisClmn = 32,
        BreakRow = 64
    }
}
