// Stand-in for the CAD system: distances and angles to and from text. Decimal and scientific forms are
// read and written invariant; engineering, architectural and fractional read feet (') and inches ("),
// whole and fractional ("1'-6 1/2\""). Angles are radians in, degrees as text. A text that is none of
// these throws the host's eInvalidInput.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Autodesk.AutoCAD.Runtime
{
    public static class Converter
    {
        public static double StringToDistance(string value)
        {
            return StringToDistance(value, DistanceUnitFormat.Current);
        }

        public static double StringToDistance(string value, DistanceUnitFormat format)
        {
            string text = (value ?? "").Trim();
            if ((format == DistanceUnitFormat.Current || format == DistanceUnitFormat.Decimal || format == DistanceUnitFormat.Scientific)
                && double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double d))
                return d;
            if (format != DistanceUnitFormat.Decimal && format != DistanceUnitFormat.Scientific)
            {
                Match m = Regex.Match(text, @"^(?:(\d+(?:\.\d+)?)')?-?\s*(?:(\d+(?:\.\d+)?)?(?:[\s-]*(\d+)/(\d+))?""?)?$");
                if (m.Success && text.Length > 0 && (m.Groups[1].Success || m.Groups[2].Success || m.Groups[3].Success))
                    return (m.Groups[1].Success ? 12 * Num(m.Groups[1].Value) : 0) + (m.Groups[2].Success ? Num(m.Groups[2].Value) : 0)
                        + (m.Groups[3].Success ? Num(m.Groups[3].Value) / Num(m.Groups[4].Value) : 0);
            }
            throw new Exception(ErrorStatus.InvalidInput);
        }

        private static double Num(string text) => double.Parse(text, CultureInfo.InvariantCulture);

        public static string DistanceToString(double value)
        {
            return DistanceToString(value, DistanceUnitFormat.Current, -1);
        }

        /// <summary>The distance as decimal text, with the given number of places (-1: as many as it needs).</summary>
        public static string DistanceToString(double value, DistanceUnitFormat format, int precision)
        {
            return precision < 0 ? value.ToString("0.########", CultureInfo.InvariantCulture) : value.ToString("F" + precision, CultureInfo.InvariantCulture);
        }

        public static string AngleToString(double value)
        {
            return (value * 180 / Math.PI).ToString("0.########", CultureInfo.InvariantCulture);
        }

        public static double StringToAngle(string value)
        {
            if (!double.TryParse((value ?? "").Trim().TrimEnd('d', '°'), NumberStyles.Float, CultureInfo.InvariantCulture, out double degrees))
                throw new Exception(ErrorStatus.InvalidInput);
            return degrees * Math.PI / 180;
        }
    }
}
