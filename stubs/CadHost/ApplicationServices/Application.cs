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
            return ShowModalDialog(null, formToShow);
        }

        /// <summary>With the owner's window handle (none here) and whether the dialog keeps its last place.</summary>
        public static DialogResult ShowModalDialog(System.IntPtr owner, Form formToShow, bool persistSizeAndPosition)
        {
            return ShowModalDialog(null, formToShow);
        }

        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow)
        {
            DeferButtonResults(formToShow, formToShow);
            return formToShow.ShowDialog(owner);
        }

        /// <summary>
        /// As on .NET, a button's DialogResult closes the dialog only after the button's Click handlers
        /// have run; Mono would raise Closing and close it before them.
        /// </summary>
        private static void DeferButtonResults(Form form, Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is Button button && button.DialogResult != DialogResult.None)
                {
                    DialogResult result = button.DialogResult;
                    button.DialogResult = DialogResult.None;
                    button.Click += (s, e) => form.DialogResult = result;
                }
                DeferButtonResults(form, control);
            }
        }

        /// <summary>There is no help viewer here: the topic asked for is written to the command line.</summary>
        public static void InvokeHelp(string helpFile, string helpTopic)
        {
            DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\nHelp: " + (helpFile ?? "") + "#" + helpTopic + "\n");
        }
    }
}
