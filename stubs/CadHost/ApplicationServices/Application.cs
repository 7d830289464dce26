// Stand-in for the CAD system: the application object of the user interface side (documents, modal
// dialogs, help).
using System.Collections;
using System.ComponentModel;
using System.Linq;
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

        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow)
        {
            DeferButtonResults(formToShow, formToShow);
            // Made now, as .NET has it: Mono makes it when a drop-down cell first binds its list, and the
            // grid then ends that first edit.
            _ = formToShow.BindingContext;
            KeepPickedValues(formToShow);
            return formToShow.ShowDialog(owner);
        }

        /// <summary>
        /// As on .NET, a grid's drop-down cell that lists objects keeps the value (ValueMember) of the entry
        /// whose text (DisplayMember) was picked; Mono would keep the text.
        /// </summary>
        private static void KeepPickedValues(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is DataGridView grid)
                    grid.CellValueChanged += (s, e) =>
                    {
                        if (e.RowIndex >= 0 && grid[e.ColumnIndex, e.RowIndex] is DataGridViewComboBoxCell cell && cell.DataSource is IList list
                            && cell.Value is string text && cell.DisplayMember != "" && cell.ValueMember != "")
                        {
                            object entry = list.Cast<object>().FirstOrDefault(o => Equals(TypeDescriptor.GetProperties(o)[cell.DisplayMember]?.GetValue(o), text));
                            if (entry != null)
                                cell.Value = TypeDescriptor.GetProperties(entry)[cell.ValueMember]?.GetValue(entry);
                        }
                    };
                KeepPickedValues(control);
            }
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
