// Stand-in for the CAD system: a column of an extraction's report (see IDxColumn2).
namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxColumn2 : IDxColumn2
    {
        internal DxColumn2(string globalName, string displayName, FormatInfo format)
        {
            GlobalName = globalName;
            DisplayName = displayName;
            FormatInfo = OriginalFormatInfo = format;
        }

        /// <summary>The flags by their names.</summary>
        public static class Flag
        {
            public const DxColumn2Flags kHidden = DxColumn2Flags.kHidden;
            public const DxColumn2Flags kNewIdentical = DxColumn2Flags.kNewIdentical;
            public const DxColumn2Flags kFormula = DxColumn2Flags.kFormula;
        }

        public string GlobalName { get; }

        public string DisplayName { get; set; }

        public DxColumn2Flags Flags { get; set; }

        public DxCombineMode CombineMode { get; set; }

        public DxSubTotalMode SubTotalMode { get; set; }

        public string Filter { get; set; } = "";

        public FormatInfo FormatInfo { get; set; }

        public FormatInfo OriginalFormatInfo { get; }

        /// <summary>A formula column's expression as the user wrote it.</summary>
        public string DisplayedFormula { get; internal set; } = "";

        internal string Formula { get; set; } = "";
    }
}
