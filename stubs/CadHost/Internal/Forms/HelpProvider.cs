// Stand-in for the CAD system: the help of a plug-in's dialog: a topic for the dialog and one for each
// control that F1 asks about. There is no help viewer: the topic goes to the command line.
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Internal.Forms
{
    public class HelpProvider
    {
        public string HelpTopic { get; set; }

        /// <summary>F1 on the control shows the control's topic.</summary>
        public void Add(System.ComponentModel.Component component, string helpId)
        {
            if (!(component is Control control))
                return;
            control.HelpRequested += (s, e) =>
            {
                Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, helpId);
                e.Handled = true;
            };
        }

        public void InvokeHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, HelpTopic);
        }

        /// <summary>The prefix of the topics of the dialog's controls.</summary>
        public string HelpPrefix { get; set; }

        public void InvokeHelp(string helpTopic)
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, helpTopic);
        }

        private readonly ToolTip toolTip = new ToolTip();

        public void SetToolTip(Control control, string caption)
        {
            toolTip.SetToolTip(control, caption);
        }

        /// <summary>The tooltip whose content the dialog gives when it is asked for (NeedToolTip).</summary>
        public Autodesk.Internal.Windows.ToolTip ToolTip { get; } = new Autodesk.Internal.Windows.ToolTip();

        /// <summary>The control's tooltip comes from ToolTip's NeedToolTip when the mouse rests on it.</summary>
        public void SetToolTip(Control control)
        {
            control.MouseHover += (s, e) => ToolTip.Request(control, control is DataGridView grid ? HoveredColumn(grid) : null);
        }

        public void SetToolTip(ToolStripItem item)
        {
            item.MouseHover += (s, e) => ToolTip.Request(item.Owner, item);
        }

        private static object HoveredColumn(DataGridView grid)
        {
            var hit = grid.HitTest(grid.PointToClient(Control.MousePosition).X, grid.PointToClient(Control.MousePosition).Y);
            return hit.ColumnIndex >= 0 ? grid.Columns[hit.ColumnIndex] : null;
        }
    }
}
