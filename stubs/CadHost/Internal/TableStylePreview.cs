// Stand-in for the CAD system: the preview of a table in a table style: a small table (a title row,
// a header row and data rows over three columns) drawn as a grid of its texts.
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public class TableStylePreview : UserControl
    {
        private bool enabled = true;

        public Table Table { get; } = new Table();

        public ObjectId TableStyle { get; set; }

        public int NumRows { get; set; } = 5;

        public string TitleText { get; set; } = "";

        public string HeaderText { get; set; } = "";

        public string DataText { get; set; } = "";

        /// <summary>Makes the preview's table: the title, a header row, and data rows up to NumRows.</summary>
        public void InitializeTable()
        {
            Table.SetSize(System.Math.Max(2, NumRows), 3);
            Table.Cells[0, 0].TextString = TitleText;
            for (int r = 1; r < Table.Rows.Count; r++)
                for (int c = 0; c < 3; c++)
                    Table.Cells[r, c].TextString = r == 1 ? HeaderText : DataText;
        }

        public void ShowTablePreview(bool show)
        {
            Invalidate();
        }

        public void EnablePreview(bool enable)
        {
            enabled = enable;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!enabled || Table.Rows.Count == 0 || Table.Columns.Count == 0)
                return;
            float h = (float)(Height - 1) / Table.Rows.Count, w = (float)(Width - 1) / Table.Columns.Count;
            for (int r = 0; r < Table.Rows.Count; r++)
                for (int c = 0; c < Table.Columns.Count; c++)
                {
                    var cell = new RectangleF(c * w, r * h, w, h);
                    e.Graphics.DrawRectangle(Pens.Gray, cell.X, cell.Y, cell.Width, cell.Height);
                    e.Graphics.DrawString(Table.Cells[r, c].TextString, Font, Brushes.Black, cell);
                }
        }
    }
}
