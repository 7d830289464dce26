using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AltaTix {
    /// <summary>
    /// The multiline edit tools: one button per tool, in columns of crosses, tees, corner and
    /// vertices, cuts and welds. Picking a tool closes the dialog with the tool's number in
    /// Selection, which MLEDIT hands to the host's edit; Close leaves Selection at -1.
    /// </summary>
    public class MlineEditForm : Form {
        static readonly string[] toolNames_ = { "Closed Cross", "Open Cross", "Merged Cross", "Closed Tee", "Open Tee", "Merged Tee",
            "Corner Joint", "Add Vertex", "Delete Vertex", "Cut Single", "Cut All", "Weld All" };

        public MlineEditForm() {
            Selection = -1;
            Text = "Multiline Edit Tools";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(4 * 110 + 20, 3 * 40 + 60);
            for (int i = 0; i < toolNames_.Length; i++) {
                int tool = i;
                Button b = new Button { Name = "toolButton" + i, Text = toolNames_[i], Bounds = new Rectangle(10 + i / 3 * 110, 10 + i % 3 * 40, 100, 32) };
                b.Click += (s, e) => { Selection = tool; DialogResult = DialogResult.OK; };
                Controls.Add(b);
            }
            Button close = new Button { Name = "closeButton", Text = "Close", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(ClientSize.Width - 180, ClientSize.Height - 35, 80, 25) };
            Button help = new Button { Name = "helpButton", Text = "Help", Bounds = new Rectangle(ClientSize.Width - 90, ClientSize.Height - 35, 80, 25) };
            help.Click += (s, e) => HelpUtil.InvokeMleditHelp();
            Controls.Add(close);
            Controls.Add(help);
            CancelButton = close;
        }

        /// <summary>The number of the tool picked (0 to 11, in the order of the buttons), or -1.</summary>
        public int Selection { get; private set; }
    }
}
