// Stand-in for the CAD system: a font of the host's font lists: shape fonts (.shx beside the host) and
// the system's TrueType fonts.
using System;
using System.Drawing.Text;
using System.Linq;

namespace Autodesk.AutoCAD.Windows.Data
{
    public class UIFontInfo
    {
        private static readonly string[] ShapeFonts = { "Simplex", "Txt", "Romans", "Isocp" };

        public string Name { get; private set; }

        public bool IsTrueType { get; private set; }

        /// <summary>The font of that name, or null when there is none.</summary>
        public static UIFontInfo GetFontInfo(string name)
        {
            string shape = ShapeFonts.FirstOrDefault(f => f.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (shape != null)
                return new UIFontInfo { Name = shape };
            using (var fonts = new InstalledFontCollection())
            {
                var family = fonts.Families.FirstOrDefault(f => f.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                return family == null ? null : new UIFontInfo { Name = family.Name, IsTrueType = true };
            }
        }

        public override string ToString() => Name;
    }
}
