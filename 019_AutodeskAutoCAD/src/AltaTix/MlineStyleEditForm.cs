/*
 * Modal editor over working_, a MlineStyle that Initialize fills from the drawing and that is
 * never itself added to the database. Control events write into working_: Changed copies the cap
 * and joint settings and hands the preview a fresh copy, EditElement changes the selected element,
 * and the description box writes its text directly. The loading_ flag keeps Changed, ShowElement
 * and EditElement idle while Initialize, SelectElement and ShowElement set controls from working_.
 * Initialize must run before the dialog is shown, since OK uses the id it stores; OK then copies
 * working_ into a new dictionary entry or the existing style in one transaction.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.AltaTix {
    /// <summary>
    /// Edits a multiline style: description, caps (line, outer arc, inner arcs, angle at the start
    /// and end), joints and the elements (offset and colour). The edit works on a copy, which the
    /// preview control of the style manager shows as it changes; OK writes it into the style, or for
    /// a new style adds it to the drawing under its name. Cancel changes nothing.
    /// </summary>
    public class MlineStyleEditForm : Form {
        internal TextBox descriptionTextBox;
        internal CheckBox startSquareCheckBox, endSquareCheckBox, startRoundCheckBox, endRoundCheckBox, startInnerCheckBox, endInnerCheckBox, showMitersCheckBox;
        internal NumericUpDown startAngleUpDown, endAngleUpDown, offsetUpDown;
        internal ListBox elementsListBox;
        internal Button addButton, deleteButton, colorButton;
        Label nameLabel;
        /// <summary>
        /// Readonly, so each Initialize overwrites its contents through Set rather than replacing
        /// the object.
        /// </summary>
        readonly MlineStyle working_ = new MlineStyle();
        ObjectId id_;
        /// <summary>
        /// Chooses in okButton_Click between adding a dictionary entry and writing over the style
        /// at id_.
        /// </summary>
        bool isNew_;
        bool loading_;

        public MlineStyleEditForm() {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            // Wider than the style manager: centred on the screen, so that it is not pushed off it.
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(560, 330);
            nameLabel = new Label { Bounds = new Rectangle(12, 10, 530, 20) };
            descriptionTextBox = new TextBox { Name = "descriptionTextBox", Bounds = new Rectangle(100, 34, 448, 20) };
            GroupBox caps = new GroupBox { Text = "Caps", Bounds = new Rectangle(12, 64, 250, 220) };
            caps.Controls.Add(new Label { Text = "Start", Bounds = new Rectangle(100, 18, 60, 18) });
            caps.Controls.Add(new Label { Text = "End", Bounds = new Rectangle(170, 18, 60, 18) });
            startSquareCheckBox = CapRow(caps, 40, "Line:", "startSquareCheckBox", out endSquareCheckBox, "endSquareCheckBox");
            startRoundCheckBox = CapRow(caps, 68, "Outer arc:", "startRoundCheckBox", out endRoundCheckBox, "endRoundCheckBox");
            startInnerCheckBox = CapRow(caps, 96, "Inner arcs:", "startInnerCheckBox", out endInnerCheckBox, "endInnerCheckBox");
            caps.Controls.Add(new Label { Text = "Angle:", Bounds = new Rectangle(8, 126, 90, 18) });
            startAngleUpDown = AngleBox(caps, "startAngleUpDown", 100);
            endAngleUpDown = AngleBox(caps, "endAngleUpDown", 170);
            showMitersCheckBox = new CheckBox { Name = "showMitersCheckBox", Text = "Display joints", Bounds = new Rectangle(8, 170, 200, 20) };
            showMitersCheckBox.CheckedChanged += (s, e) => Changed();
            caps.Controls.Add(showMitersCheckBox);
            GroupBox elements = new GroupBox { Text = "Elements", Bounds = new Rectangle(272, 64, 276, 220) };
            elementsListBox = new ListBox { Name = "elementsListBox", Bounds = new Rectangle(8, 20, 260, 95) };
            elementsListBox.SelectedIndexChanged += (s, e) => ShowElement();
            addButton = new Button { Name = "addButton", Text = "Add", Bounds = new Rectangle(8, 122, 80, 25) };
            // The value Add returns is passed to SelectElement as the row to select, so the new
            // element, offset 0 and white, is selected wherever it was placed.
            addButton.Click += (s, e) => SelectElement(working_.Elements.Add(new MlineStyleElement(0, Autodesk.AutoCAD.Colors.Color.FromColor(Color.White)), false));
            deleteButton = new Button { Name = "deleteButton", Text = "Delete", Bounds = new Rectangle(94, 122, 80, 25) };
            // The first element is selected after a delete; SelectElement disables this button
            // again when one element is left.
            deleteButton.Click += (s, e) => { working_.Elements.RemoveAt(elementsListBox.SelectedIndex); SelectElement(0); };
            offsetUpDown = new NumericUpDown { Name = "offsetUpDown", DecimalPlaces = 3, Increment = 0.1m, Minimum = -10000, Maximum = 10000, Bounds = new Rectangle(80, 156, 100, 20) };
            // Offset edits go through EditElement, which takes the element out and adds it back so
            // it lands in its place by offset.
            offsetUpDown.ValueChanged += (s, e) => EditElement(el => el.Offset = (double)offsetUpDown.Value);
            colorButton = new Button { Name = "colorButton", Bounds = new Rectangle(80, 186, 100, 25) };
            colorButton.Click += colorButton_Click;
            elements.Controls.AddRange(new Control[] { elementsListBox, addButton, deleteButton,
                new Label { Text = "Offset:", Bounds = new Rectangle(8, 158, 70, 18) }, offsetUpDown,
                new Label { Text = "Color:", Bounds = new Rectangle(8, 190, 70, 18) }, colorButton });
            Button ok = new Button { Name = "okButton", Text = "OK", Bounds = new Rectangle(296, 295, 80, 25) };
            Button cancel = new Button { Name = "cancelButton", Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(382, 295, 80, 25) };
            Button help = new Button { Name = "helpButton", Text = "Help", Bounds = new Rectangle(468, 295, 80, 25) };
            ok.Click += okButton_Click;
            help.Click += (s, e) => HelpUtil.InvokeMlstyleModifyHelp();
            // Written straight into working_ without calling Changed, so the preview does not
            // update for the description.
            descriptionTextBox.TextChanged += (s, e) => { working_.Description = descriptionTextBox.Text; };
            Controls.AddRange(new Control[] { nameLabel, new Label { Text = "Description:", Bounds = new Rectangle(12, 37, 85, 18) }, descriptionTextBox,
                caps, elements, ok, cancel, help });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The style manager's preview, which shows the style as it is edited.</summary>
        public MlineStylePreviewControl PreviewControl { get; set; }

        /// <summary>After OK, the style written (a new one's id); else ObjectId.Null for a new style.</summary>
        public ObjectId StyleId { get; private set; }

        /// <summary>Edits the style id; with isNew, a new style called name that starts as a copy of it.</summary>
        public void Initialize(string name, ObjectId id, bool isNew) {
            // The style is read from the database that owns id, not necessarily the active
            // document; the transaction only reads.
            Database db = id.Database;
            using (Transaction trans = db.TransactionManager.StartTransaction()) {
                working_.Set((MlineStyle)trans.GetObject(id, OpenMode.ForRead), false);
                trans.Commit();
            }
            working_.Name = name;
            id_ = id;
            isNew_ = isNew;
            // A new style has no id until OK adds it, so a cancelled new style reports
            // ObjectId.Null.
            StyleId = isNew ? ObjectId.Null : id;
            Text = isNew ? "New Multiline Style" : "Modify Multiline Style";
            nameLabel.Text = "Style: " + working_.Name;
            // Without this, setting startSquareCheckBox would fire Changed and copy the not yet
            // updated endSquareCheckBox into working_.EndSquareCap, overwriting the value read
            // from the drawing.
            loading_ = true;
            descriptionTextBox.Text = working_.Description;
            startSquareCheckBox.Checked = working_.StartSquareCap;
            endSquareCheckBox.Checked = working_.EndSquareCap;
            startRoundCheckBox.Checked = working_.StartRoundCap;
            endRoundCheckBox.Checked = working_.EndRoundCap;
            startInnerCheckBox.Checked = working_.StartInnerArcs;
            endInnerCheckBox.Checked = working_.EndInnerArcs;
            showMitersCheckBox.Checked = working_.ShowMiters;
            // Stored angles are radians, shown in degrees to two places: pi/2 becomes 90.00. The
            // angle must lie between 10 and 170 degrees, or the Value setter throws
            // ArgumentOutOfRangeException.
            startAngleUpDown.Value = (decimal)Math.Round(working_.StartAngle * 180 / Math.PI, 2);
            endAngleUpDown.Value = (decimal)Math.Round(working_.EndAngle * 180 / Math.PI, 2);
            loading_ = false;
            // Fills the element list and selects the first element; the Changed call at its end
            // sends the first preview.
            SelectElement(0);
        }

        CheckBox CapRow(GroupBox box, int y, string text, string startName, out CheckBox end, string endName) {
            CheckBox start = new CheckBox { Name = startName, Bounds = new Rectangle(100, y, 60, 20) };
            end = new CheckBox { Name = endName, Bounds = new Rectangle(170, y, 60, 20) };
            start.CheckedChanged += (s, e) => Changed();
            end.CheckedChanged += (s, e) => Changed();
            box.Controls.AddRange(new Control[] { new Label { Text = text, Bounds = new Rectangle(8, y + 2, 90, 18) }, start, end });
            // Returns the start box and passes the end box out, so one call builds a labelled row
            // of two boxes.
            return start;
        }

        NumericUpDown AngleBox(GroupBox box, string name, int x) {
            // The ends are drawn at 10 to 170 degrees from the line.
            NumericUpDown angle = new NumericUpDown { Name = name, DecimalPlaces = 2, Minimum = 10, Maximum = 170, Value = 90, Bounds = new Rectangle(x, 124, 62, 20) };
            angle.ValueChanged += (s, e) => Changed();
            box.Controls.Add(angle);
            return angle;
        }

        /// <summary>Takes the cap and joint settings into the copy and shows it in the preview.</summary>
        void Changed() {
            if (loading_) {
                return;
            }
            // Every cap and joint setting is copied on each call, whichever control fired, so
            // working_ always matches all the boxes.
            working_.StartSquareCap = startSquareCheckBox.Checked;
            working_.EndSquareCap = endSquareCheckBox.Checked;
            working_.StartRoundCap = startRoundCheckBox.Checked;
            working_.EndRoundCap = endRoundCheckBox.Checked;
            working_.StartInnerArcs = startInnerCheckBox.Checked;
            working_.EndInnerArcs = endInnerCheckBox.Checked;
            working_.ShowMiters = showMitersCheckBox.Checked;
            // Degrees back to radians: 45 becomes about 0.785.
            working_.StartAngle = (double)startAngleUpDown.Value * Math.PI / 180;
            working_.EndAngle = (double)endAngleUpDown.Value * Math.PI / 180;
            if (PreviewControl != null) {
                // The preview gets a separate copy on each change, so it never holds working_
                // itself.
                MlineStyle copy = new MlineStyle();
                copy.Set(working_, false);
                PreviewControl.PreviewStyle = copy;
            }
        }

        /// <summary>Lists the elements again (they are kept in order of offset) and selects one.</summary>
        void SelectElement(int index) {
            loading_ = true;
            elementsListBox.Items.Clear();
            foreach (MlineStyleElement el in working_.Elements) {
                // The offset shows up to three decimals with no trailing zeros: 0.5 shows as 0.5,
                // 2 as 2, 1.2345 as 1.235, followed by the colour's text.
                elementsListBox.Items.Add(el.Offset.ToString("0.###", CultureInfo.CurrentCulture) + "    " + el.Color);
            }
            // Dropped before the index is set, so that change fires ShowElement and the offset and
            // colour controls show the selected element.
            loading_ = false;
            // Min keeps the row in range: SelectElement(5) on three elements selects row 2.
            elementsListBox.SelectedIndex = Math.Min(index, elementsListBox.Items.Count - 1);
            // A style keeps one element at least.
            deleteButton.Enabled = working_.Elements.Count > 1;
            // Ends with Changed so the preview follows element edits as well, since Changed copies
            // all of working_.
            Changed();
        }

        void ShowElement() {
            if (loading_ || elementsListBox.SelectedIndex < 0) {
                return;
            }
            MlineStyleElement el = working_.Elements[elementsListBox.SelectedIndex];
            loading_ = true;
            // loading_ stops ValueChanged from reaching EditElement, which would remove and re-add
            // the element just shown.
            offsetUpDown.Value = (decimal)el.Offset;
            loading_ = false;
            colorButton.Text = el.Color.ToString();
            // The button's colour is what colorButton_Click later offers as the dialog's starting
            // colour.
            colorButton.BackColor = el.Color.ColorValue;
        }

        /// <summary>Changes the selected element; it moves to its place by offset.</summary>
        void EditElement(Action<MlineStyleElement> edit) {
            int i = elementsListBox.SelectedIndex;
            if (loading_ || i < 0) {
                return;
            }
            // The element is edited, taken out and added again so it moves to its place by offset,
            // and the index Add returns is selected; raising the middle of offsets -0.5, 0, 0.5 to
            // 1 moves it to the last row.
            MlineStyleElement el = working_.Elements[i];
            edit(el);
            working_.Elements.RemoveAt(i);
            SelectElement(working_.Elements.Add(el, false));
        }

        private void colorButton_Click(object sender, EventArgs e) {
            // The dialog opens on the selected element's colour, which ShowElement put on the
            // button.
            using (ColorDialog dlg = new ColorDialog { Color = colorButton.BackColor }) {
                if (dlg.ShowDialog(this) == DialogResult.OK) {
                    // On Cancel the element is left as it is.
                    EditElement(el => el.Color = Autodesk.AutoCAD.Colors.Color.FromColor(dlg.Color));
                }
            }
        }

        private void okButton_Click(object sender, EventArgs e) {
            Database db = id_.Database;
            // Both branches write inside one transaction, and nothing reaches the drawing until
            // Commit.
            using (Transaction trans = db.TransactionManager.StartTransaction()) {
                // A new style becomes a fresh dictionary entry whose id SetAt returns into
                // StyleId; otherwise the stored style at id_ is opened for write and takes
                // working_'s settings in place, keeping its id.
                if (isNew_) {
                    DBDictionary dict = (DBDictionary)trans.GetObject(db.MLStyleDictionaryId, OpenMode.ForWrite);
                    MlineStyle style = new MlineStyle();
                    style.Set(working_, false);
                    StyleId = dict.SetAt(style.Name, style);
                    trans.AddNewlyCreatedDBObject(style, true);
                } else {
                    ((MlineStyle)trans.GetObject(id_, OpenMode.ForWrite)).Set(working_, false);
                }
                trans.Commit();
            }
            // OK closes the dialog only after the commit has succeeded.
            DialogResult = DialogResult.OK;
        }
    }
}
