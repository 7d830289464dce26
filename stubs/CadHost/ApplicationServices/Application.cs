// Stand-in for the CAD system: the application object of the user interface side (documents, modal
// dialogs, help).
using System.Windows.Forms;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;

        /// <summary>The application's data that its user interface binds to (system variables).</summary>
        public static Autodesk.AutoCAD.Windows.Data.DataBindings UIBindings { get; } = new Autodesk.AutoCAD.Windows.Data.DataBindings();

        /// <summary>Shows the form as a modal WinForms dialog over the host.</summary>
        public static DialogResult ShowModalDialog(Form formToShow)
        {
            return formToShow.ShowDialog();
        }

        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow)
        {
            return formToShow.ShowDialog(owner);
        }

        /// <summary>There is no help viewer here: the topic asked for is written to the command line.</summary>
        public static void InvokeHelp(string helpFile, string helpTopic)
        {
            DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\nHelp: " + (helpFile ?? "") + "#" + helpTopic + "\n");
        }
    }
}
