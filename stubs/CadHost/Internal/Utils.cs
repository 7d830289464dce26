// Stand-in for the CAD system: its dialogs and helpers that plug-ins call: the table style manager,
// the data link manager and the cell format dialog (plain WinForms dialogs), text extents (measured
// with the system's font), undo boundaries (there is no undo here).
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>The table style manager: lists the drawing's styles (the stand-in's styles are not edited).</summary>
        public static void InvokeTableStyleDialog()
        {
            DatabaseServices.Database db = HostApplicationServices.WorkingDatabase;
            var styles = (DBDictionary)db.GetObject(db.TableStyleDictionaryId);
            MessageBox.Show("Table styles: " + string.Join(", ", styles.Select(e => e.Key)), "Table Style");
        }

        /// <summary>The data link manager: picks one of the drawing's data links.</summary>
        public static DialogResult InvokeDataLinkManagerDialog(DatabaseServices.Database db, int mode, IWin32Window owner, ref ObjectId dataLink)
        {
            var links = db.DataLinkManager.GetDataLink().Select(id => (DataLink)db.GetObject(id)).ToList();
            using (var form = new Form { Text = "Data Link Manager", Width = 320, Height = 240, FormBorderStyle = FormBorderStyle.FixedDialog })
            {
                var list = new ListBox { Left = 8, Top = 8, Width = 290, Height = 150, DataSource = links.Select(l => l.Name).ToList() };
                form.Controls.Add(list);
                form.Controls.Add(new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 140, Top = 170 });
                form.Controls.Add(new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 220, Top = 170 });
                DialogResult result = form.ShowDialog(owner);
                if (result == DialogResult.OK && list.SelectedIndex >= 0)
                    dataLink = links[list.SelectedIndex].ObjectId;
                return list.SelectedIndex >= 0 ? result : DialogResult.Cancel;
            }
        }

        /// <summary>The cell format dialog: the data type and the format string.</summary>
        public static DialogResult InvokeDataTypeDialog(DataType dataType, UnitType unitType, string format, object value, int options, IWin32Window owner,
            string title, string helpTopic, out DataType newDataType, out UnitType newUnitType, out string newFormat)
        {
            using (var form = new Form { Text = title, Width = 320, Height = 160, FormBorderStyle = FormBorderStyle.FixedDialog })
            {
                var types = new ComboBox { Left = 8, Top = 8, Width = 290, DropDownStyle = ComboBoxStyle.DropDownList, DataSource = Enum.GetValues(typeof(DataType)) };
                var text = new TextBox { Left = 8, Top = 40, Width = 290, Text = format ?? "" };
                form.Controls.AddRange(new Control[] { types, text, new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 140, Top = 80 },
                    new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 220, Top = 80 } });
                form.Load += (s, e) => types.SelectedItem = dataType;
                DialogResult result = form.ShowDialog(owner);
                newDataType = types.SelectedItem is DataType t ? t : dataType;
                newUnitType = unitType;
                newFormat = text.Text;
                return result;
            }
        }

        /// <summary>The width and height of the text at the height (the stand-in's one text style, a sans serif font).</summary>
        public static Point2d GetTextExtents(ObjectId textStyle, string text, double height)
        {
            using (var font = new Font(FontFamily.GenericSansSerif, 100f, GraphicsUnit.Pixel))
            {
                Size size = TextRenderer.MeasureText(text ?? "", font);
                return new Point2d(size.Width * height / 100.0, height);
            }
        }

        public static void WriteUndoBoundary(DatabaseServices.Database db, UndoBoundaryEnum boundary, string commandName)
        {
        }

        /// <summary>There are no floating windows here.</summary>
        public static void EnableFloatingWindows(bool enable)
        {
        }
    }
}
