// Stand-in for the CAD system: a table style: its cell styles (Title, Header, Data) and their text
// heights and margins. Every drawing has the style Standard; the stand-in's styles have no template.
using System.Collections.Specialized;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class TableStyle : DBObject
    {
        public string Name { get; set; } = "Standard";

        public AnnotativeStates Annotative { get; set; } = AnnotativeStates.False;

        public StringCollection CellStyles { get; } = new StringCollection { "_TITLE", "_HEADER", "_DATA" };

        public double HorizontalCellMargin { get; set; } = 0.06;

        public double VerticalCellMargin { get; set; } = 0.06;

        public bool IsTitleSuppressed { get; set; }

        public bool IsHeaderSuppressed { get; set; }

        public ObjectId Template => ObjectId.Null;

        /// <summary>Data for the data style, Label for the others.</summary>
        public CellClass CellClass(string cellStyle) => cellStyle == "_DATA" ? DatabaseServices.CellClass.Data : DatabaseServices.CellClass.Label;

        public double TextHeight(RowType rowType) => rowType == RowType.TitleRow ? 0.25 : 0.18;

        /// <summary>The text style of a cell style or a kind of row: the drawing's one text style, Standard.</summary>
        public ObjectId TextStyle(string cellStyle) => ObjectId.Null;

        public ObjectId TextStyle(RowType rowType) => ObjectId.Null;
    }
}
