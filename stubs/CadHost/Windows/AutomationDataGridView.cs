// Stand-in for the CAD system: its data grid view with UI automation support, a WinForms grid.
namespace Autodesk.AutoCAD.Windows
{
    public class AutomationDataGridView : System.Windows.Forms.DataGridView
    {
    }
}
