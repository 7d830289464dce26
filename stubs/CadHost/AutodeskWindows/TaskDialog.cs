// Stand-in for the CAD system: a task dialog of the host's user interface library, shown as a plain
// WinForms dialog: its main text, a verification check box and command buttons by id. Show returns
// the id of the button that closed it (0 when it was closed otherwise); a callback that returns true
// on a button's click keeps the dialog open. Dialogs kept in the host's
// resource file are made by CreateFromFile from their id (see AcadTaskDialogs); those that a name
// gives, with their values filled in, are:
//   ExportLayoutFileCreated     the exported drawing was written: open it (1001) or not (1002)
//   ExportLayoutFileCreatedSDI  the exported drawing was written (OK, 1)
// Any other name shows the name and the values it was given, with Yes, No and Cancel and a check box.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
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
            bool named = Dialogs.TryGetValue(id, out var found);
            if (!named)
                found = (id + (values == null ? "" : "\n" + string.Join("\n", values.Select(p => p.Key + ": " + p.Value))),
                    new[] { ((int)TaskDialogResult.Yes, "Yes"), ((int)TaskDialogResult.No, "No"), ((int)TaskDialogResult.Cancel, "Cancel") });
            string text = found.Text;
            foreach (var pair in named ? values : new Dictionary<string, string>())
                text = text.Replace("{" + pair.Key + "}", pair.Value);
            var dialog = new TaskDialog { WindowTitle = "CadHost", ContentText = text, VerificationText = named ? null : "Do not show this again" };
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
                var active = new ActiveTaskDialog { Verification = check };
                for (int i = Buttons.Count - 1; i >= 0; i--)
                {
                    int id = Buttons[i].Key;
                    var button = new Button { Name = "button" + id, Text = Buttons[i].Value, Size = new Size(Math.Max(100, TextRenderer.MeasureText(Buttons[i].Value, form.Font).Width + 20), 28) };
                    x -= button.Width + 12;
                    button.Location = new Point(x, 162);
                    button.Click += (s, e) =>
                    {
                        if (Callback?.Invoke(active, new TaskDialogCallbackArgs(TaskDialogNotification.ButtonClicked, check.Checked, id), null) == true)
                            return;
                        result = id;
                        form.Close();
                    };
                    active.Buttons[id] = button;
                    form.Controls.Add(button);
                }
                if (x < 12)   // buttons wider than the dialog: it grows to hold them
                {
                    form.ClientSize = new Size(form.ClientSize.Width + 12 - x, form.ClientSize.Height);
                    foreach (Button b in active.Buttons.Values)
                        b.Left += 12 - x;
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

        /// <summary>The footer, the dialog's width and icon, hyperlinks and command links: the plain dialog shows none of them.</summary>
        public string FooterText { get; set; }
        public int Width { get; set; }
        public bool EnableHyperlinks { get; set; }
        public bool UseCommandLinks { get; set; }
        public bool AllowDialogCancellation { get; set; }
        public TaskDialogIcon MainIcon { get; set; }

        private TaskDialogCommonButtons commonButtons;

        /// <summary>The common buttons, shown after the command buttons (OK with the id 1).</summary>
        public TaskDialogCommonButtons CommonButtons
        {
            get { return commonButtons; }
            set
            {
                commonButtons = value;
                if ((value & TaskDialogCommonButtons.Ok) != 0)
                    Buttons.Add(new KeyValuePair<int, string>(1, "OK"));
            }
        }
    }
}
