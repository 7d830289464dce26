// Stand-in for the CAD system: a task dialog of the host's user interface library, shown as a plain
// WinForms dialog: its main text, a verification check box and command buttons by id. Show returns
// the id of the button that closed it (0 when it was closed otherwise). Dialogs kept in the host's
// resource file are made by CreateFromFile from their id (see AcadTaskDialogs); those that a name
// gives, with their values filled in, are:
//   ExportLayoutFileCreated     the exported drawing was written: open it (1001) or not (1002)
//   ExportLayoutFileCreatedSDI  the exported drawing was written (OK, 1)
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.Windows
{
    public sealed class TaskDialog
    {
        public string WindowTitle { get; set; }

        public string MainInstruction { get; set; }

        public string ContentText { get; set; }

        public string VerificationText { get; set; }

        /// <summary>The command buttons: id and text.</summary>
        internal List<KeyValuePair<int, string>> Buttons { get; } = new List<KeyValuePair<int, string>>();

        public TaskDialogCallback Callback { get; set; }

        public static TaskDialog CreateFromFile(string source, int id, object callbackData)
        {
            TaskDialog dialog = Autodesk.AutoCAD.Internal.AcadTaskDialogs.Create(source, id);
            if (dialog == null)
                throw new ArgumentException("No task dialog " + id + " in " + source);
            return dialog;
        }

        private static readonly Dictionary<string, (string Text, (int Id, string Label)[] Buttons)> Dialogs = new Dictionary<string, (string, (int, string)[])>
        {
            { "ExportLayoutFileCreated", ("The layout was exported to {FullPathAndFileName}.", new[] { (1001, "Open the drawing"), (1002, "Close") }) },
            { "ExportLayoutFileCreatedSDI", ("The layout was exported to {FullPathAndFileName}.", new[] { (1, "OK") }) },
        };

        /// <summary>The dialog of that name, its {names} replaced by the values.</summary>
        public static TaskDialog CreateFromFile(string source, string id, Dictionary<string, string> values)
        {
            if (!Dialogs.TryGetValue(id, out var found))
                throw new ArgumentException("No task dialog " + id + " in " + source);
            string text = found.Text;
            foreach (var pair in values)
                text = text.Replace("{" + pair.Key + "}", pair.Value);
            var dialog = new TaskDialog { WindowTitle = "CadHost", ContentText = text };
            foreach (var button in found.Buttons)
                dialog.Buttons.Add(new KeyValuePair<int, string>(button.Id, button.Label));
            return dialog;
        }

        public int Show(IWin32Window owner)
        {
            using (var form = new Form { Text = WindowTitle, FormBorderStyle = FormBorderStyle.FixedDialog, ClientSize = new Size(440, 200), StartPosition = FormStartPosition.CenterScreen })
            {
                var text = new Label { Name = "contentLabel", Text = MainInstruction + Environment.NewLine + Environment.NewLine + ContentText, Location = new Point(12, 12), Size = new Size(416, 110) };
                var check = new CheckBox { Name = "verificationCheckBox", Text = VerificationText, Location = new Point(12, 128), Size = new Size(416, 24), Visible = VerificationText != null };
                form.Controls.Add(text);
                form.Controls.Add(check);
                int result = 0, x = 440;
                var active = new ActiveTaskDialog();
                for (int i = Buttons.Count - 1; i >= 0; i--)
                {
                    int id = Buttons[i].Key;
                    var button = new Button { Name = "button" + id, Text = Buttons[i].Value, Size = new Size(100, 28) };
                    x -= 112;
                    button.Location = new Point(x, 162);
                    button.Click += (s, e) => { result = id; form.Close(); };
                    active.Buttons[id] = button;
                    form.Controls.Add(button);
                }
                check.CheckedChanged += (s, e) => Callback?.Invoke(active, new TaskDialogCallbackArgs(TaskDialogNotification.VerificationClicked, check.Checked), null);
                form.ShowDialog(owner);
                return result;
            }
        }

        public int Show(IntPtr hwndOwner)
        {
            return Show((IWin32Window)null);
        }
    }
}
