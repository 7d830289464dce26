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
    }
}
