namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// An item of a ComboBoxWithIcon: its text and the index of its icon in the box's image list
    /// (-1 for none).
    /// </summary>
    public class ComboBoxIconItem
    {
        public string Text { get; set; } = "";

        public int ImageIndex { get; set; } = -1;

        public override string ToString()
        {
            return Text;
        }
    }
}
