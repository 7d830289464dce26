// Stand-in for the CAD system: its services for the multiline dialogs: style names, whether a style
// may change (no multiline in the drawing uses it), .mln style files (saved through a file dialog,
// read for loading), the preview's background colour, and the multiline edit tools. The stand-in
// has no geometry engine: of the edit tools it does Add Vertex and Delete Vertex; the others
// (crosses, tees, corner joint, cuts and welds) are named on the command line and change nothing.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Internal
{
    public static class MlinesMgdServices
    {
        /// <summary>The edit tools by the number that the edit dialog hands on.</summary>
        private static readonly string[] Tools = { "Closed Cross", "Open Cross", "Merged Cross", "Closed Tee", "Open Tee", "Merged Tee",
            "Corner Joint", "Add Vertex", "Delete Vertex", "Cut Single", "Cut All", "Weld All" };

        private static Autodesk.AutoCAD.ApplicationServices.Document Doc => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

        /// <summary>A name of 1 to 255 characters without &lt; &gt; / \ " : ; ? * | , = `.</summary>
        public static bool IsValidStyleName(string name)
        {
            return !string.IsNullOrWhiteSpace(name) && name.Length <= 255 && name.IndexOfAny("<>/\\\":;?*|,=`".ToCharArray()) < 0;
        }

        /// <summary>A style that a multiline of the drawing uses may not be changed, renamed or deleted.</summary>
        public static bool IsStyleAlterable(string name)
        {
            Database db = Doc.Database;
            return !db.Objects.OfType<Mline>().Any(m => !m.IsErased && string.Equals(((MlineStyle)db.GetObject(m.Style)).Name, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The host's own style file, beside it.</summary>
        public static string GetDefaultMlnFilename()
        {
            return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CadHost.mln");
        }

        /// <summary>The host keeps no style open between dialogs here.</summary>
        public static void CloseCachedMLStyle()
        {
        }

        /// <summary>The background of model space: black.</summary>
        public static void GetDisplayBGColor(Autodesk.AutoCAD.Colors.Color bg)
        {
            bg.ColorValue = System.Drawing.Color.Black;
        }

        /// <summary>A colour too close to the background is drawn in white on a dark background, black on a light one.</summary>
        public static void AdjustColorToBackground(ref System.Drawing.Color color, System.Drawing.Color bg)
        {
            if (Math.Abs(color.R - bg.R) + Math.Abs(color.G - bg.G) + Math.Abs(color.B - bg.B) < 96)
                color = bg.GetBrightness() < 0.5 ? System.Drawing.Color.White : System.Drawing.Color.Black;
        }

        /// <summary>Asks for a .mln file (starting from mlnFile) and writes the style into it, in place of one of the same name.</summary>
        public static void ShowSaveDialog(ObjectId styleId, ref string mlnFile)
        {
            using (var dialog = new SaveFileDialog { Filter = "Multiline style files (*.mln)|*.mln", OverwritePrompt = false, DefaultExt = "mln" })
            {
                if (!string.IsNullOrEmpty(mlnFile))
                {
                    dialog.InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(mlnFile));
                    dialog.FileName = Path.GetFileName(mlnFile);
                }
                if (dialog.ShowDialog() != DialogResult.OK)
                    return;
                try
                {
                    MlineStyle style;
                    using (Transaction t = styleId.Database.TransactionManager.StartTransaction())
                    {
                        style = (MlineStyle)t.GetObject(styleId, OpenMode.ForRead);
                        t.Commit();
                    }
                    List<MlineStyle> styles = File.Exists(dialog.FileName) ? ReadMlnFile(dialog.FileName).ToList() : new List<MlineStyle>();
                    int i = styles.FindIndex(s => s.Name == style.Name);
                    if (i >= 0)
                        styles[i] = style;
                    else
                        styles.Add(style);
                    WriteMlnFile(dialog.FileName, styles);
                    mlnFile = dialog.FileName;
                }
                catch (System.Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is FormatException)
                {
                    MessageBox.Show(ex.Message, HostApplicationServices.Current.Product, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>The styles of a .mln file (pairs of lines: a group code, then its value), not in any drawing.</summary>
        public static MlineStyle[] ReadMlnFile(string mlnFile)
        {
            string[] lines = File.ReadAllLines(mlnFile);
            var styles = new List<MlineStyle>();
            MlineStyle style = null;
            MlineStyleElement element = null;
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                string value = lines[i + 1].Trim();
                Func<double> number = () => double.Parse(value, CultureInfo.InvariantCulture);
                switch (int.Parse(lines[i].Trim(), CultureInfo.InvariantCulture))
                {
                    case 0:
                        style = value == "MLINESTYLE" ? new MlineStyle() : null;
                        if (style != null)
                            styles.Add(style);
                        element = null;
                        break;
                    case 2: if (style != null) style.Name = value; break;
                    case 3: if (style != null) style.Description = value; break;
                    case 70: if (style != null) style.Flags = int.Parse(value, CultureInfo.InvariantCulture); break;
                    case 51: if (style != null) style.StartAngle = number() * Math.PI / 180; break;
                    case 52: if (style != null) style.EndAngle = number() * Math.PI / 180; break;
                    case 49:
                        element = new MlineStyleElement(number(), Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White));
                        style?.Elements.Add(element, false);
                        break;
                    case 62:
                        int aci = int.Parse(value, CultureInfo.InvariantCulture);
                        if (element != null && aci > 0 && aci < 256)
                            element.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(Autodesk.AutoCAD.Colors.EntityColor.LookUpRgb((byte)aci))));
                        break;
                    case 420:
                        if (element != null)
                            element.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(int.Parse(value, CultureInfo.InvariantCulture))));
                        break;
                }
            }
            return styles.ToArray();
        }

        private static void WriteMlnFile(string mlnFile, IEnumerable<MlineStyle> styles)
        {
            var w = new StringWriter(CultureInfo.InvariantCulture);
            Action<int, object> pair = (code, value) => w.Write(code + "\n" + Convert.ToString(value, CultureInfo.InvariantCulture) + "\n");
            foreach (MlineStyle s in styles)
            {
                pair(0, "MLINESTYLE");
                pair(2, s.Name);
                pair(70, s.Flags);
                pair(3, s.Description);
                pair(51, s.StartAngle * 180 / Math.PI);
                pair(52, s.EndAngle * 180 / Math.PI);
                pair(71, s.Elements.Count);
                foreach (MlineStyleElement e in s.Elements)
                {
                    pair(49, e.Offset);
                    pair(420, e.Color.ColorValue.ToArgb() & 0xFFFFFF);
                }
            }
            pair(0, "EOF");
            File.WriteAllText(mlnFile, w.ToString());
        }

        /// <summary>Runs the edit tool that the dialog picked (-1: none) on a multiline picked by handle.</summary>
        public static void ProcessMlEditCommand(int selection)
        {
            if (selection < 0 || selection >= Tools.Length)
                return;
            Editor ed = Doc.Editor;
            ed.WriteMessage("\n" + Tools[selection] + "\n");
            if (Tools[selection] != "Add Vertex" && Tools[selection] != "Delete Vertex")
            {
                ed.WriteMessage("The stand-in draws no multiline joints, cuts or welds.\n");
                return;
            }
            PromptNestedEntityResult pick = ed.GetNestedEntity("Select mline");
            if (pick.Status != PromptStatus.OK)
                return;
            using (Transaction t = Doc.Database.TransactionManager.StartTransaction())
            {
                var mline = t.GetObject(pick.ObjectId, OpenMode.ForWrite) as Mline;
                if (mline == null)
                {
                    ed.WriteMessage("\nSelect a multiline.\n");
                    return;
                }
                PromptPointResult at = ed.GetPoint("Point on mline");
                if (at.Status != PromptStatus.OK)
                    return;
                List<Point3d> v = mline.Vertices;
                Func<int, double> toVertex = i => v[i].GetVectorTo(at.Value).Length;
                if (Tools[selection] == "Add Vertex")
                {
                    // Into the segment that passes closest by the point: the one with the least detour.
                    int segment = Enumerable.Range(0, v.Count - 1).OrderBy(i => toVertex(i) + toVertex(i + 1) - v[i].GetVectorTo(v[i + 1]).Length).First();
                    v.Insert(segment + 1, at.Value);
                }
                else if (v.Count > 2)
                    v.RemoveAt(Enumerable.Range(0, v.Count).OrderBy(toVertex).First());
                else
                {
                    ed.WriteMessage("\nA multiline keeps two vertices.\n");
                    return;
                }
                t.Commit();
            }
        }
    }
}
