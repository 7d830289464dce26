using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class TableStyleHelper
    {
        /// <summary>
        /// Gives the target style the cell styles (text height and style, colours, alignment) of
        /// the source style's rows.
        /// </summary>
        public static void CopyCellStyles(TableStyle target, TableStyle source)
        {
            foreach (RowType row in new[] { RowType.DataRow, RowType.HeaderRow, RowType.TitleRow })
            {
                target.SetTextHeight(source.TextHeight(row), (int)row);
                target.SetColor(source.Color(row), (int)row);
                target.SetBackgroundColor(source.BackgroundColor(row), (int)row);
                target.SetAlignment(source.Alignment(row), (int)row);
            }
        }
    }
}
