using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// A text column whose cells (TextAndImageCell) show an image before their text; the column's
    /// image is the one of each cell that has none of its own.
    /// </summary>
    public class TextAndImageColumn : DataGridViewTextBoxColumn
    {
        public TextAndImageColumn()
        {
            CellTemplate = new TextAndImageCell();
        }

        public Image Image { get; set; }
    }
}
