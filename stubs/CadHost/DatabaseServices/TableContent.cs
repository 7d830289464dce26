// Stand-in for the CAD system: the cells of a table without its drawing part (a table style's
// template is one). The stand-in's table styles have no template, so none is ever made with cells.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class TableContent : DBObject
    {
        private readonly List<string[]> cells = new List<string[]>();
        private readonly List<string> styles = new List<string>();

        public int NumberOfRows => cells.Count;

        public int NumberOfColumns => cells.Count == 0 ? 0 : cells[0].Length;

        public ObjectId TableStyleId { get; set; }

        /// <summary>The cell style of the cell (of the row when column is -1).</summary>
        public string GetCellStyle(int row, int column) => styles[row];

        public object GetValue(int row, int column) => cells[row][column] ?? "";

        public double GetTextHeight(int row, int column) => 0.18;

        public bool IsMerged(int row, int column) => false;
    }
}
