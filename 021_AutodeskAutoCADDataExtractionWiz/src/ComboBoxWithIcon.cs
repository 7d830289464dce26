using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// A combo box whose owner-drawn items (ComboBoxIconItem) show an icon from its image list.
    /// </summary>
    public class ComboBoxWithIcon : ComboBox
    {
        public ImageList ImageList { get; set; }

        /// <summary>
        /// Visual styles paint the edit portion themselves.
        /// </summary>
        public bool VistaTheme => Application.RenderWithVisualStyles;

        /// <summary>
        /// True when the item is drawn in the edit portion of the box, not in the drop-down list.
        /// </summary>
        public bool IsInEdit(DrawItemState state)
        {
            return (state & DrawItemState.ComboBoxEdit) != 0;
        }
    }
}
