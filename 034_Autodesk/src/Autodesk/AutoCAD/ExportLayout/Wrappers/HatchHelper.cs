using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class HatchHelper
    {
        /// <summary>
        /// Scales the hatch's pattern by the given factor; true when the hatch changed.
        /// </summary>
        public static bool UpdateHatchBoundaries(Hatch hatch, double scale)
        {
            if (hatch.IsSolidFill || scale <= 0.0 || scale == 1.0)
            {
                return false;
            }
            hatch.PatternScale *= scale;
            return true;
        }
    }
}
