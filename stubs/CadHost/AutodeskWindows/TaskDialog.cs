// Stand-in for the CAD system: a task dialog of the host, shown as a WinForms dialog: its text, with the
// values filled in, and its buttons, whose ids Show returns. The host's dialogs by id:
//   ExportLayoutFileCreated     the exported drawing was written: open it (1001) or not (1002)
//   ExportLayoutFileCreatedSDI  the exported drawing was written (OK, 1)
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public class TaskDialog
    {
        private static readonly Dictionary<string, (string Text, (int Id, string Label)[] Buttons)> Dialogs = new Dictionary<string, (string, (int, string)[])>
        {
            { "ExportLayoutFileCreated", ("The layout was exported to {FullPathAndFileName}.", new[] { (1001, "Open the drawing"), (1002, "Close") }) },
            { "ExportLayoutFileCreatedSDI", ("The layout was exported to {FullPathAndFileName}.", new[] { (1, "OK") }) },
        };

        private string text;
        private (int Id, string Label)[] buttons;

        /// <summary>The dialog of that id, its {names} replaced by the values.</summary>
        public static TaskDialog CreateFromFile(string source, string id, Dictionary<string, string> values)
        {
            if (!Dialogs.TryGetValue(id, out var dialog))
                throw new ArgumentException("No task dialog " + id + " in " + source);
            string text = dialog.Text;
            foreach (var pair in values)
                text = text.Replace("{" + pair.Key + "}", pair.Value);
            return new TaskDialog { text = text, buttons = dialog.Buttons };
        }

        /// <summary>Shows the dialog; the id of the button pressed (the last button's when it is closed).</summary>
        public int Show(IntPtr owner)
        {
            using (var form = new Form { Text = "CadHost", FormBorderStyle = FormBorderStyle.FixedDialog, Width = 460, Height = 160, StartPosition = FormStartPosition.CenterScreen })
            {
                int result = buttons[buttons.Length - 1].Id;
                form.Controls.Add(new Label { Text = text, Left = 12, Top = 12, Width = 420, Height = 50 });
                for (int i = 0; i < buttons.Length; i++)
                {
                    var b = buttons[i];
                    var button = new Button { Text = b.Label, Left = 12 + i * 150, Top = 75, Width = 140 };
                    button.Click += (s, e) => { result = b.Id; form.Close(); };
                    form.Controls.Add(button);
                }
                form.ShowDialog();
                return result;
            }
        }
    }
}
