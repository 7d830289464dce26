// Stand-in for the CAD system: a table style: per row type its text, colours, alignment, grid and format.
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class TableStyle : DBObject
    {
        private Dictionary<string, object> values = new Dictionary<string, object>();

        private T Get<T>(string key, T defaultValue) => values.TryGetValue(key, out object v) ? (T)v : defaultValue;

        public string Description { get; set; } = "";

        public int BitFlags { get; set; }

        public int FlowDirection { get; set; }

        public double HorizontalCellMargin { get; set; } = 0.06;

        public double VerticalCellMargin { get; set; } = 0.06;

        public bool IsTitleSuppressed { get; set; }

        public bool IsHeaderSuppressed { get; set; }

        public double TextHeight(RowType rowType) => Get("TextHeight" + rowType, 0.18);

        public double TextHeight(string cellStyle) => Get("TextHeight" + cellStyle, 0.18);

        public void SetTextHeight(double height, int rowTypes) => values["TextHeight" + (RowType)rowTypes] = height;

        public ObjectId TextStyle(RowType rowType) => Get("TextStyle" + rowType, ObjectId.Null);

        public void SetTextStyle(ObjectId id, int rowTypes) => values["TextStyle" + (RowType)rowTypes] = id;

        public Color Color(RowType rowType) => Get<Color>("Color" + rowType, Colors.Color.FromColorIndex(ColorMethod.ByBlock, 0));

        public void SetColor(Color color, int rowTypes) => values["Color" + (RowType)rowTypes] = color;

        public Color BackgroundColor(RowType rowType) => Get<Color>("BackgroundColor" + rowType, Colors.Color.FromColorIndex(ColorMethod.None, 257));

        public void SetBackgroundColor(Color color, int rowTypes) => values["BackgroundColor" + (RowType)rowTypes] = color;

        public CellAlignment Alignment(RowType rowType) => Get("Alignment" + rowType, CellAlignment.TopLeft);

        public void SetAlignment(CellAlignment alignment, int rowTypes) => values["Alignment" + (RowType)rowTypes] = alignment;

        public Color GridColor(GridLineType gridLineType, RowType rowType) => Get<Color>("GridColor" + gridLineType + rowType, Colors.Color.FromColorIndex(ColorMethod.ByBlock, 0));

        public void SetGridColor(Color color, int gridLineTypes, int rowTypes) => values["GridColor" + (GridLineType)gridLineTypes + (RowType)rowTypes] = color;

        public LineWeight GridLineWeight(GridLineType gridLineType, RowType rowType) => Get("GridLineWeight" + gridLineType + rowType, LineWeight.ByBlock);

        public void SetGridLineWeight(LineWeight lineWeight, int gridLineTypes, int rowTypes) => values["GridLineWeight" + (GridLineType)gridLineTypes + (RowType)rowTypes] = lineWeight;

        public bool GridVisibility(GridLineType gridLineType, RowType rowType) => Get("GridVisibility" + gridLineType + rowType, true);

        public void SetGridVisibility(bool visible, int gridLineTypes, int rowTypes) => values["GridVisibility" + (GridLineType)gridLineTypes + (RowType)rowTypes] = visible;

        public int DataType(RowType rowType) => Get("DataType" + rowType, 4);

        public int UnitType(RowType rowType) => Get("UnitType" + rowType, 0);

        public void SetDataType(int dataType, int unitType, RowType rowType)
        {
            values["DataType" + rowType] = dataType;
            values["UnitType" + rowType] = unitType;
        }

        public string Format(RowType rowType) => Get("Format" + rowType, "");

        public void SetFormat(string format, RowType rowType) => values["Format" + rowType] = format;

        internal override void CopyCollections()
        {
            values = new Dictionary<string, object>(values);
        }
    }
}
