// Stand-in for the CAD system: the host's internal helpers that plug-ins call: the recover modes of
// opening a drawing, the status bar's progress meter (written to the command line), viewport visual
// styles and views (there is no screen: zoom, pan and orbit are told on the command line), the table
// style manager, the data link manager and the cell format dialog (plain WinForms dialogs), text extents
// (measured with the system's font), undo boundaries (there is no undo here).
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>While set, drawings are opened by RECOVERALL.</summary>
        internal static bool RecoverAllMode { get; private set; }

        /// <summary>While set, the next drawing opened is recovered: what can't be read is left out and written to its audit log.</summary>
        internal static bool RecoverRequestedMode { get; private set; }

        public static void SetRecoverAllMode(bool mode)
        {
            RecoverAllMode = mode;
        }

        public static void SetRecoverRequestedMode(bool mode)
        {
            RecoverRequestedMode = mode;
        }

        private static void Tell(string message)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[" + message + "]");
        }

        private static Autodesk.AutoCAD.DatabaseServices.Database Db => HostApplicationServices.WorkingDatabase;

        public static bool SetApplicationStatusBarProgressMeter(string label, int minPos, int maxPos)
        {
            Tell(label + " (0 of " + maxPos + ")");
            return true;
        }

        public static void SetApplicationStatusBarProgressMeter(int pos)
        {
        }

        public static void RestoreApplicationStatusBar()
        {
        }

        /// <summary>The visual style of the current viewport (VSCURRENT).</summary>
        public static ObjectId GetCurrentViewportVisualStyleId()
        {
            return visualStyleId((string)Db.GetSystemVariable("VSCURRENT"));
        }

        public static void SetCurrentViewportVisualStyle(ObjectId visualStyleId)
        {
            Db.SetSystemVariable("VSCURRENT", visualStyleName(visualStyleId));
        }

        public static ObjectId visualStyleId(string name)
        {
            return Db.VisualStyles.First(v => v.Name.Equals(name, StringComparison.OrdinalIgnoreCase)).ObjectId;
        }

        public static string visualStyleName(ObjectId id)
        {
            return ((DBVisualStyle)id.Database.GetObject(id)).Name;
        }

        public static bool Is3dVisualStyle(string name)
        {
            return Db.VisualStyles.Any(v => v.Is3d && v.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
        }

        public static void Zoom()
        {
            Tell("zoom");
        }

        /// <summary>Zooms to the pickfirst set: told on the command line with the objects' handles.</summary>
        public static void ZoomObjects(bool perspective)
        {
            PromptSelectionResult implied = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.SelectImplied();
            Tell("zoom to the selected objects" + (implied?.Status == PromptStatus.OK ? ": " + string.Join(" ", implied.Value.GetObjectIds().Select(id => id.Handle.ToString())) : ""));
        }

        public static void Pan()
        {
            Tell("pan");
        }

        public static void Orbit()
        {
            Tell("orbit");
        }

        public static void VpMaxCommand()
        {
        }

        public static void VpMinCommand()
        {
        }

        /// <summary>The question whether meshes are turned into solids: answered on the command line.</summary>
        public static MeshConversionType ShowMeshConversionTaskDialog()
        {
            PromptResult r = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                .GetKeywords("\nConvert the meshes to solids [Convert/Cancel]", "Convert", "Cancel");
            return r.Status == PromptStatus.OK && r.StringResult == "Convert" ? MeshConversionType.EnclosedSolid : MeshConversionType.Cancel;
        }

        /// <summary>Deletes the drawing's dimensional constraints; the stand-in's drawings hold none, so there is nothing to delete.</summary>
        public static void DeleteDimConstraints(Autodesk.AutoCAD.DatabaseServices.Database db, bool bDeleteAll)
        {
        }

        /// <summary>The drawing's modified flags (DBMOD).</summary>
        public static int GetDbmodFromDocument(Autodesk.AutoCAD.ApplicationServices.Document doc)
        {
            return Convert.ToInt32(doc.Database.GetSystemVariable("DBMOD"));
        }

        public static void SetDbmod(int dbmod, Autodesk.AutoCAD.DatabaseServices.Database db)
        {
            db.SetSystemVariable("DBMOD", (short)dbmod);
        }

        /// <summary>The table style manager: lists the drawing's styles (the stand-in's styles are not edited).</summary>
        public static void InvokeTableStyleDialog()
        {
            Autodesk.AutoCAD.DatabaseServices.Database db = HostApplicationServices.WorkingDatabase;
            var styles = (DBDictionary)db.GetObject(db.TableStyleDictionaryId);
            MessageBox.Show("Table styles: " + string.Join(", ", styles.Select(e => e.Key)), "Table Style");
        }

        /// <summary>The data link manager: picks one of the drawing's data links.</summary>
        public static DialogResult InvokeDataLinkManagerDialog(Autodesk.AutoCAD.DatabaseServices.Database db, int mode, IWin32Window owner, ref ObjectId dataLink)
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

        public static void WriteUndoBoundary(Autodesk.AutoCAD.DatabaseServices.Database db, UndoBoundaryEnum boundary, string commandName)
        {
        }

        /// <summary>There are no floating windows here.</summary>
        public static void EnableFloatingWindows(bool enable)
        {
        }

        /// <summary>True when the command runs now, at any depth.</summary>
        public static bool IsCommandActive(string globalName)
        {
            return CadHost.Runner.RunningCommands.Any(c => c.Name.Equals(globalName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>True when a command with any of the flags runs now, at any depth.</summary>
        public static bool IsInCommandStack(Autodesk.AutoCAD.Runtime.CommandFlags flags)
        {
            return CadHost.Runner.RunningCommands.Any(c => (c.Flags & flags) != 0);
        }

        /// <summary>Adds a command while the host runs; it runs as the plug-ins' commands do.</summary>
        public static void AddCommand(string groupName, string globalName, string localName, Autodesk.AutoCAD.Runtime.CommandFlags flags, CommandCallback func)
        {
            CadHost.Runner.SetCommand(globalName, flags, func);
        }

        public static bool IsCommandDefined(string globalName)
        {
            return CadHost.Runner.HasCommand(globalName);
        }

        public static void RemoveCommand(string groupName, string globalName)
        {
            CadHost.Runner.SetCommand(globalName, 0, null);
        }

        /// <summary>The options dialog is the host's; there is none here: the page asked for is named on the command line.</summary>
        public static void InvokeOptionsDialog(string tab, bool modeless, int helpId, bool showTab)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\nOptions: " + tab + "\n");
        }

        /// <summary>The bitmap's size as an image of the graphics system (no pixels are drawn here).</summary>
        public static Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 ConvertBitmapToAcGiImageBGRA32(System.Drawing.Bitmap bitmap)
        {
            return new Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32(bitmap?.Width ?? 0, bitmap?.Height ?? 0);
        }
    }
}
