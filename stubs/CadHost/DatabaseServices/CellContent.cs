// Stand-in for the CAD system: one content (text) of a table cell.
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
    }
}
