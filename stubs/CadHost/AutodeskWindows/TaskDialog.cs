// Stand-in for the CAD system's windows library: a task dialog from the host's task dialog file (see
// AcadTaskDialogs), shown as a WinForms dialog with its text and a button for each of its buttons.
// Show returns the id of the button clicked (2, Cancel, when the dialog is closed).
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public sealed class TaskDialog
    {
        private string title, text;
        private (int id, string label)[] buttons;

        public TaskDialogCallback Callback { get; set; }

        /// <summary>The dialog of that id in the file; a missing id throws ArgumentException.</summary>
        public static TaskDialog CreateFromFile(string fileName, int id, object callbackData)
        {
            string[] line = File.ReadAllLines(fileName).Where(l => !l.StartsWith(";")).Select(l => l.Split('|'))
                .FirstOrDefault(f => f.Length == 4 && f[0].Trim() == id.ToString()) ?? throw new ArgumentException("No task dialog " + id + " in " + fileName);
            return new TaskDialog
            {
                title = line[1],
                text = line[2],
                buttons = line[3].Split(';').Select(b => b.Split(new[] { '=' }, 2)).Select(b => (int.Parse(b[0]), b[1])).ToArray(),
            };
        }

        public int Show(IWin32Window owner)
        {
            int result = 2;
            var active = new ActiveTaskDialog();
            using (var form = new Form { Text = title, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent,
                MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false, Width = 460, Height = 150 + 30 * buttons.Length })
            {
                form.Controls.Add(new Label { Text = text, Left = 12, Top = 12, Width = 420, Height = 60 });
                for (int i = 0; i < buttons.Length; i++)
                {
                    int id = buttons[i].id;
                    var button = new Button { Text = buttons[i].label, Left = 12, Top = 80 + 30 * i, Width = 420, Height = 26 };
                    button.Click += (s, e) =>
                    {
                        if (Callback?.Invoke(active, new TaskDialogCallbackArgs(TaskDialogNotification.ButtonClicked, id), null) == true)
                            return;
                        result = id;
                        form.Close();
                    };
                    form.Controls.Add(button);
                }
                form.ShowDialog(owner);
            }
            return result;
        }
    }
}
