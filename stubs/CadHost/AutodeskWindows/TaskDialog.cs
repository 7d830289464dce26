// Stand-in for the CAD system: a task dialog defined in the host's file of task dialogs. The stand-in
// has no such file: the dialog shows its name and the values it was given, with Yes, No and Cancel
// (and a check box that the callback hears), as a WinForms dialog.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public sealed class TaskDialog
    {
        private readonly string text;

        private TaskDialog(string text)
        {
            this.text = text;
        }

        public TaskDialogCallback Callback { get; set; }

        public static TaskDialog CreateFromFile(string source, string name, Dictionary<string, string> keyValues)
        {
            return new TaskDialog(name + (keyValues == null ? "" : "\n" + string.Join("\n", keyValues.Select(p => p.Key + ": " + p.Value))));
        }

        /// <summary>Shows the dialog; the result is the number of the button that closed it.</summary>
        public int Show(IntPtr owner)
        {
            using (var form = new Form { Text = "CadHost", Width = 420, Height = 220, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterScreen })
            {
                form.Controls.Add(new Label { Text = text, Left = 12, Top = 12, Width = 380, Height = 100 });
                var check = new CheckBox { Text = "Do not show this again", Left = 12, Top = 118, Width = 200 };
                var active = new ActiveTaskDialog(form);
                check.CheckedChanged += (s, e) => Callback?.Invoke(active, new TaskDialogCallbackArgs(TaskDialogNotification.VerificationClicked, check.Checked), null);
                form.Controls.Add(check);
                int left = 150;
                foreach (var result in new[] { TaskDialogResult.Yes, TaskDialogResult.No, TaskDialogResult.Cancel })
                {
                    var button = new Button { Text = result.ToString(), Tag = (int)result, Left = left, Top = 145, Width = 75 };
                    button.Click += (s, e) => { form.Tag = result; form.Close(); };
                    form.Controls.Add(button);
                    left += 80;
                }
                form.Tag = TaskDialogResult.Cancel;
                form.ShowDialog();
                return (int)(TaskDialogResult)form.Tag;
            }
        }
    }
}
