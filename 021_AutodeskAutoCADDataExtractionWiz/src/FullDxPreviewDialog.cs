using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Shows the whole output table of the refine page in a grid of its own.
    /// </summary>
    public class FullDxPreviewDialog : Form
    {
        public FullDxPreviewDialog()
        {
            Text = LocalResources.GetString("FullPreview.Title");
            ClientSize = new System.Drawing.Size(640, 420);
            DataGridView = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false };
            var close = new Button { Text = LocalResources.GetString("FullPreview.Close"), DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(DataGridView);
            Controls.Add(close);
            AcceptButton = CancelButton = close;
        }

        public DataGridView DataGridView { get; }
    }
}
