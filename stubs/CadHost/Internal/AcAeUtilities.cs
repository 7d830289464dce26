// Stand-in for the CAD system: the block editor's colours of constraint states (host settings, kept for the session).
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Internal
{
    public static class AcAeUtilities
    {
        public enum ConstraintType
        {
            Undefined,
            Full,
            Partial,
            Confilct,
        }

        private static readonly Dictionary<ConstraintType, Color> Colors = new Dictionary<ConstraintType, Color>
        {
            { ConstraintType.Undefined, Color.FromColorIndex(ColorMethod.ByAci, 7) },
            { ConstraintType.Full, Color.FromColorIndex(ColorMethod.ByAci, 6) },
            { ConstraintType.Partial, Color.FromColorIndex(ColorMethod.ByAci, 4) },
            { ConstraintType.Confilct, Color.FromColorIndex(ColorMethod.ByAci, 1) },
        };

        public static Color GetBeditConstraintColor(ConstraintType type) => Colors[type];

        public static void SetBeditConstraintColor(ConstraintType type, Color color) => Colors[type] = color;
    }
}
