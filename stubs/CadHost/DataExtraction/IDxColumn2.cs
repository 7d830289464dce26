// Stand-in for the CAD system: a column of an extraction's report.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxColumn2
    {
        string GlobalName { get; }

        string DisplayName { get; set; }

        DxColumn2Flags Flags { get; set; }

        DxCombineMode CombineMode { get; set; }

        DxSubTotalMode SubTotalMode { get; set; }

        /// <summary>The row filter (a DataView expression) of the column; "" for none.</summary>
        string Filter { get; set; }

        FormatInfo FormatInfo { get; set; }

        FormatInfo OriginalFormatInfo { get; }
    }
}
