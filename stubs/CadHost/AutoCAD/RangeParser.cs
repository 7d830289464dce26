// Stand-in for the CAD system: values and ranges of lookup table cells ("5", "[1,2]", "(1,2)", "<3",
// ">3") between their canonical text (invariant numbers; angles in radians) and the text of the current
// units (distances by LUNITS, angles in degrees). A number that doesn't read gives an empty text.
using System.Globalization;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD
{
    public static class RangeParser
    {
        public enum Unit
        {
            NoUnits = 0,
            Angular = 1,
            Distance = 2,
        }

        public static bool CanonicalToSystemRange(int unit, string canonical, out string system) => CanonicalToSystemRange((Unit)unit, canonical, out system);

        public static bool CanonicalToSystemRange(Unit unit, string canonical, out string system)
        {
            system = Convert(canonical, text =>
            {
                double value = double.Parse(text, CultureInfo.InvariantCulture);
                return unit == Unit.Angular ? Converter.AngleToString(value) : unit == Unit.Distance ? Converter.DistanceToString(value) : text;
            });
            return system.Length > 0;
        }

        public static bool SystemRangeToCanonical(int unit, string system, out string canonical) => SystemRangeToCanonical((Unit)unit, system, out canonical);

        public static bool SystemRangeToCanonical(Unit unit, string system, out string canonical)
        {
            canonical = Convert(system, text =>
            {
                double value = unit == Unit.Angular ? Converter.StringToAngle(text) : unit == Unit.Distance ? Converter.StringToDistance(text) : double.Parse(text, CultureInfo.InvariantCulture);
                return value.ToString("R", CultureInfo.InvariantCulture);
            });
            return canonical.Length > 0;
        }

        /// <summary>Converts each number of the range; "" when one doesn't read.</summary>
        private static string Convert(string range, System.Func<string, string> number)
        {
            Match m = Regex.Match((range ?? "").Trim(), @"^([\[(<>]=?)?\s*([^,\])]*?)\s*(?:,\s*([^\])]*?)\s*)?([\])])?$");
            if (!m.Success || m.Groups[2].Value.Length == 0)
                return "";
            try
            {
                string result = m.Groups[1].Value + number(m.Groups[2].Value);
                if (m.Groups[3].Success)
                    result += "," + number(m.Groups[3].Value);
                return result + m.Groups[4].Value;
            }
            catch (System.Exception ex) when (ex is System.FormatException || ex is System.OverflowException || ex is Exception)
            {
                return "";
            }
        }
    }
}
