// Stand-in for the CAD system: one content (text) of a table cell: a value at a text height.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class CellContent
    {
        private readonly Cell cell;

        internal CellContent(Cell cell)
        {
            this.cell = cell;
        }

        public string TextString
        {
            get { return cell.TextString; }
            set { cell.TextString = value; }
        }

        public CellContentTypes ContentTypes => CellContentTypes.Value;

        public object Value => cell.TextString;

        public double TextHeight { get; set; } = 0.18;
    }
}
