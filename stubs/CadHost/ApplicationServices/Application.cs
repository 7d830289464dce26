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

        public static Autodesk.AutoCAD.Windows.Window MainWindow => Core.Application.MainWindow;

        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);

        /// <summary>The application's data that its user interface binds to (system variables).</summary>
        public static Autodesk.AutoCAD.Windows.Data.DataBindings UIBindings { get; } = new Autodesk.AutoCAD.Windows.Data.DataBindings();

        /// <summary>Shows the form as a modal WinForms dialog over the host.</summary>
        public static DialogResult ShowModalDialog(Form formToShow)
        {
            return ShowModalDialog(null, formToShow);
        }

        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow, bool persistSizeAndPosition)
        {
            return ShowModalDialog(owner, formToShow);
        }

        /// <summary>The owner is a native window handle: the stand-in's main window has none.</summary>
        public static DialogResult ShowModalDialog(System.IntPtr owner, Form formToShow, bool persistSizeAndPosition)
        {
            return ShowModalDialog(null, formToShow);
        }

        /// <summary>The context menu items that plug-ins added for each kind of object.</summary>
        internal static System.Collections.Generic.List<System.Tuple<System.Type, Autodesk.AutoCAD.Windows.ContextMenuExtension>> ObjectContextMenus { get; }
            = new System.Collections.Generic.List<System.Tuple<System.Type, Autodesk.AutoCAD.Windows.ContextMenuExtension>>();

        public static void AddObjectContextMenuExtension(System.Type rxClass, Autodesk.AutoCAD.Windows.ContextMenuExtension extension)
        {
            ObjectContextMenus.Add(System.Tuple.Create(rxClass, extension));
        }

        public static void RemoveObjectContextMenuExtension(System.Type rxClass, Autodesk.AutoCAD.Windows.ContextMenuExtension extension)
        {
            ObjectContextMenus.RemoveAll(m => m.Item1 == rxClass && m.Item2 == extension);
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
        /// As on .NET, a grid's drop-down cell that lists objects shows the text (DisplayMember) of the entry
        /// whose value (ValueMember) it holds, and keeps the value of the entry whose text was picked; Mono
        /// would show the value and keep the text.
        /// </summary>
        private static void KeepPickedValues(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is DataGridView grid)
                {
                    grid.CellFormatting += (s, e) =>
                    {
                        if (e.RowIndex >= 0 && grid[e.ColumnIndex, e.RowIndex] is DataGridViewComboBoxCell cell && Entry(cell, cell.ValueMember, e.Value) is object entry)
                        {
                            e.Value = Member(entry, cell.DisplayMember);
                            e.FormattingApplied = true;
                        }
                    };
                    grid.CellValueChanged += (s, e) =>
                    {
                        if (e.RowIndex >= 0 && grid[e.ColumnIndex, e.RowIndex] is DataGridViewComboBoxCell cell && Entry(cell, cell.DisplayMember, cell.Value) is object entry
                            && !Equals(Member(entry, cell.ValueMember), cell.Value))
                            cell.Value = Member(entry, cell.ValueMember);
                    };
                }
                KeepPickedValues(control);
            }
        }

        /// <summary>The first entry of the cell's list whose member is the text; null when it lists no objects.</summary>
        private static object Entry(DataGridViewComboBoxCell cell, string member, object text)
        {
            if (!(cell.DataSource is IList list && text is string && cell.DisplayMember != "" && cell.ValueMember != ""))
                return null;
            return list.Cast<object>().FirstOrDefault(o => Equals(Member(o, member), text));
        }

        private static object Member(object entry, string name) => TypeDescriptor.GetProperties(entry)[name]?.GetValue(entry);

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

        public static bool? ShowModalWindow(object window) => Core.Application.ShowModalWindow(window);

        public static void SetSystemVariable(string name, object value) => DocumentManager.MdiActiveDocument.Database.SetSystemVariable(name, value);

        /// <summary>There is no help viewer here: the topic asked for is written to the command line.</summary>
        public static void InvokeHelp(string helpFile, string helpTopic)
        {
            DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\nHelp: " + (helpFile ?? "") + "#" + helpTopic + "\n");
        }

        public static bool? ShowModalWindow(System.IntPtr owner, object window, bool persistSizeAndPosition)
        {
            return Core.Application.ShowModalWindow(owner, window, persistSizeAndPosition);
        }
    }
}
