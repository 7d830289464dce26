// Stand-in for the CAD system: the host's annotation scale list services. The drawing's list is its
// ACDB_ANNOTATIONSCALES collection; the default lists (0 imperial, 1 metric) are the host's built-in
// ones until the user saves others, which are kept in the registry under the host's key, "Scale List".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Microsoft.Win32;

namespace Autodesk.AutoCAD.Internal
{
    public static class ScaleListHelpers
    {
        private static readonly (string name, double paper, double drawing)[][] BuiltIn =
        {
            new[] { ("1:1", 1.0, 1.0), ("1/4\" = 1'-0\"", 0.25, 12.0), ("1/2\" = 1'-0\"", 0.5, 12.0), ("1\" = 1'-0\"", 1.0, 12.0),
                ("3\" = 1'-0\"", 3.0, 12.0), ("6\" = 1'-0\"", 6.0, 12.0), ("1'-0\" = 1'-0\"", 12.0, 12.0) },
            new[] { ("1:1", 1.0, 1.0), ("1:2", 1.0, 2.0), ("1:5", 1.0, 5.0), ("1:10", 1.0, 10.0), ("1:20", 1.0, 20.0),
                ("1:50", 1.0, 50.0), ("1:100", 1.0, 100.0), ("2:1", 2.0, 1.0), ("10:1", 10.0, 1.0) },
        };

        private static string KeyName => HostApplicationServices.Current.UserRegistryProductRootKey + @"\Scale List";

        private static ObjectContextCollection Scales(Autodesk.AutoCAD.DatabaseServices.Database db) => db.ObjectContextManager.GetContextCollection(ObjectContextManager.AnnotationScales);

        private static Autodesk.AutoCAD.DatabaseServices.Database Working => HostApplicationServices.WorkingDatabase;

        /// <summary>
        /// Fills the lists with the default list of the measurement system (0 imperial, 1 metric): the built-in one,
        /// or with fromSystem false the one the user saved. Returns the name of its unit (1:1) scale.
        /// </summary>
        public static string getDefaultScaleList(bool fromSystem, int measurement, List<string> names, List<double> paper, List<double> drawing, int[] count)
        {
            names.Clear();
            paper.Clear();
            drawing.Clear();
            string unit = null;
            var saved = fromSystem ? null : Saved();
            if (saved != null && saved.Any(s => s.code >> 1 == measurement + 1))
                foreach (var s in saved.Where(s => s.code >> 1 == measurement + 1))
                {
                    names.Add(s.name);
                    paper.Add(s.paper);
                    drawing.Add(s.drawing);
                    if ((s.code & 1) == 1)
                        unit = s.name;
                }
            else
                foreach (var s in BuiltIn[measurement == 1 ? 1 : 0])
                {
                    names.Add(s.name);
                    paper.Add(s.paper);
                    drawing.Add(s.drawing);
                    if (unit == null && s.paper == s.drawing)
                        unit = s.name;
                }
            count[0] = names.Count;
            return unit ?? "1:1";
        }

        /// <summary>Saves the default lists: each scale with its code, (measurement + 1) * 2, plus 1 for the unit scale.</summary>
        public static void setDefaultScaleList(List<string> names, List<double> paper, List<double> drawing, List<int> codes, int count)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyName))
            {
                key.SetValue("Names", names.Take(count).ToArray(), RegistryValueKind.MultiString);
                key.SetValue("Paper", paper.Take(count).Select(d => d.ToString("R", CultureInfo.InvariantCulture)).ToArray(), RegistryValueKind.MultiString);
                key.SetValue("Drawing", drawing.Take(count).Select(d => d.ToString("R", CultureInfo.InvariantCulture)).ToArray(), RegistryValueKind.MultiString);
                key.SetValue("Codes", codes.Take(count).Select(c => c.ToString(CultureInfo.InvariantCulture)).ToArray(), RegistryValueKind.MultiString);
            }
        }

        private static List<(string name, double paper, double drawing, int code)> Saved()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(KeyName))
            {
                if (!(key?.GetValue("Names") is string[] names))
                    return null;
                var paper = (string[])key.GetValue("Paper");
                var drawing = (string[])key.GetValue("Drawing");
                var codes = (string[])key.GetValue("Codes");
                return names.Select((n, i) => (n, double.Parse(paper[i], CultureInfo.InvariantCulture), double.Parse(drawing[i], CultureInfo.InvariantCulture),
                    int.Parse(codes[i], CultureInfo.InvariantCulture))).ToList();
            }
        }

        /// <summary>
        /// Writes the edited list into the working drawing: the scale that was named oldNames[i] (a new one when the
        /// drawing has none of that name) becomes names[i] with its units, in this order; the others go, except
        /// those in use and those of external references.
        /// </summary>
        public static void updateScaleList(List<string> oldNames, List<string> names, List<double> paper, List<double> drawing, int count)
        {
            Autodesk.AutoCAD.DatabaseServices.Database db = Working;
            ObjectContextCollection scales = Scales(db);
            var list = new List<ObjectContext>();
            for (int i = 0; i < count; i++)
            {
                var scale = (AnnotationScale)scales.GetContext(i < oldNames.Count ? oldNames[i] : names[i]) ?? new AnnotationScale { Name = names[i] };
                foreach (DBObject o in db.Objects.Where(o => o.Contexts.Contains(scale.Name)))
                    o.Contexts[o.Contexts.IndexOf(scale.Name)] = names[i];   // objects keep a renamed scale
                scale.Name = names[i];
                scale.PaperUnits = paper[i];
                scale.DrawingUnits = drawing[i];
                if (!list.Contains(scale))
                    list.Add(scale);
            }
            var used = Used(db);
            list.AddRange(scales.Contexts.Where(c => !list.Contains(c) && (used.Contains(c) || ((AnnotationScale)c).IsTemporaryScale)));
            scales.Contexts.Clear();
            scales.Contexts.AddRange(list);
        }

        /// <summary>
        /// Fills the lists with the default list of the measurement system (1 metric, 0 imperial, -1 both, the current
        /// one first) and the scales in use that it lacks, and makes that the working drawing's list.
        /// </summary>
        public static void resetScaleList(int measurement, List<string> names, List<double> paper, List<double> drawing, int[] count)
        {
            names.Clear();
            paper.Clear();
            drawing.Clear();
            int current = Convert.ToInt32(Working.GetSystemVariable("MEASUREMENT"));
            foreach (int m in measurement < 0 ? new[] { current, 1 - current } : new[] { measurement })
            {
                var n = new List<string>();
                var p = new List<double>();
                var d = new List<double>();
                getDefaultScaleList(false, m, n, p, d, new int[1]);
                for (int i = 0; i < n.Count; i++)
                    if (!names.Contains(n[i], StringComparer.OrdinalIgnoreCase))
                    {
                        names.Add(n[i]);
                        paper.Add(p[i]);
                        drawing.Add(d[i]);
                    }
            }
            foreach (AnnotationScale s in Used(Working).Where(s => !names.Contains(s.Name, StringComparer.OrdinalIgnoreCase)))
            {
                names.Add(s.Name);
                paper.Add(s.PaperUnits);
                drawing.Add(s.DrawingUnits);
            }
            count[0] = names.Count;
            updateScaleList(names, names, paper, drawing, names.Count);
        }

        /// <summary>Fills the lists with the working drawing's scales, those of external references left out.</summary>
        public static void loadScaleList(ObjectIdCollection ids, int[] index, List<string> names, List<double> paper, List<double> drawing, int[] count)
        {
            foreach (AnnotationScale s in Scales(Working).Where(s => !((AnnotationScale)s).IsTemporaryScale))
            {
                names.Add(s.Name);
                paper.Add(s.PaperUnits);
                drawing.Add(s.DrawingUnits);
            }
            count[0] = names.Count;
        }

        /// <summary>The unit names of the scale details (paper single, plural, label; drawing single, plural, label) for MEASUREMENT.</summary>
        public static void loadScaleUnitStrings(string[] labels)
        {
            bool metric = Convert.ToInt32(Working.GetSystemVariable("MEASUREMENT")) == 1;
            string[] units = metric ? new[] { "millimeter", "millimeters", "Paper units:", "unit", "units", "Drawing units:" }
                : new[] { "inch", "inches", "Paper units:", "unit", "units", "Drawing units:" };
            Array.Copy(units, labels, Math.Min(labels.Length, units.Length));
        }

        /// <summary>The names of the scales in use: those of annotative objects and the current one (Cannoscale).</summary>
        public static void GetReferencedScaleNames(Autodesk.AutoCAD.DatabaseServices.Database db, ObjectIdCollection ids, List<string> names, int[] count)
        {
            foreach (AnnotationScale s in Used(db))
                names.Add(s.Name);
            count[0] = names.Count;
        }

        private static List<ObjectContext> Used(Autodesk.AutoCAD.DatabaseServices.Database db)
        {
            var used = db.Objects.Where(o => o.Annotative == AnnotativeStates.True).SelectMany(o => o.Contexts).Select(Scales(db).GetContext).ToList();
            used.Add(db.Cannoscale);
            return used.Where(c => c != null).Distinct().ToList();
        }

        /// <summary>The name of the drawing's first scale of paper units equal to drawing units.</summary>
        public static string GetUnitScaleName(Autodesk.AutoCAD.DatabaseServices.Database db)
        {
            return Scales(db).Cast<AnnotationScale>().FirstOrDefault(s => s.PaperUnits == s.DrawingUnits)?.Name ?? "1:1";
        }
    }
}
