/*
 * Clamps int, Point, Size and Rectangle values into a range, and applies ScaleFactor and
 * ScaleFactor2D to System.Drawing geometry. Clamping works per coordinate, and MakeSafeLTRB clamps
 * edges. A rectangle from left -10 to right 50 therefore becomes 0 to 50 and loses 10 pixels of
 * width. The single-axis Scale overloads cast the factor to ScaleFactor2D and reuse the two-axis
 * ones, which scale each coordinate separately. Integer results default to rounding away from
 * zero, and float results to no rounding.
 */
using System;
using System.Drawing;
using System.Runtime.Versioning;

namespace Autodesk.Windows.Forms
{
    public static class ScaleFactorExtensions
    {
        /// <summary>
        /// Max is applied before Min, so -5 becomes 0 and 40000 becomes 32767. When minimum exceeds
        /// maximum, the result is always maximum.
        /// </summary>
        public static int MakeSafe
            (this int value, int minimum = 0, int maximum = 32767)
            => Math.Min(Math.Max(value, minimum), maximum);

        /// <summary>
        /// 檢驗點數值，防呆避免負值，
        /// 並限定為 <paramref name="minimum"/> 與 <paramref name="maximum"/> 之間
        /// </summary>
        public static Point MakeSafe
            (this Point point, int minimum = 0, int maximum = 32767)
            => new(point.X.MakeSafe(minimum, maximum),
                point.Y.MakeSafe(minimum, maximum));

        /// <summary>
        /// 檢驗矩形數值，防呆避免負值，
        /// 並限定為 <paramref name="minimum"/> 與 <paramref name="maximum"/> 之間
        /// </summary>
        public static Rectangle MakeSafeLTRB
            (this Rectangle rectangle, int minimum = 0, int maximum = 32767)
            => Rectangle.FromLTRB(rectangle.Left.MakeSafe(minimum, maximum),
                rectangle.Top.MakeSafe(minimum, maximum),
                rectangle.Right.MakeSafe(minimum, maximum),
                rectangle.Bottom.MakeSafe(minimum, maximum));

        /// <summary>
        /// 檢驗矩形座標值，防呆避免負值，
        /// 並限定為 <paramref name="minimum"/> 與 <paramref name="maximum"/> 之間
        /// </summary>
        public static Rectangle MakeSafeLocation
            (this Rectangle rectangle, int minimum = 0, int maximum = 32767)
            => new(rectangle.Location.MakeSafe(minimum, maximum), rectangle.Size);

        /// <summary>
        /// 檢驗矩形尺寸值，防呆避免等於或小於 0，
        /// 並限定為 <paramref name="minimum"/> 與 <paramref name="maximum"/> 之間
        /// </summary>
        public static Rectangle MakeSafeSize
            (this Rectangle rectangle, int minimum = 1, int maximum = 32767)
            => new(rectangle.Location, rectangle.Size.MakeSafe(minimum, maximum));

        /// <summary>
        /// 檢驗大小，防呆避免負值，
        /// 並限定為 <paramref name="minimum"/> 與 <paramref name="maximum"/> 之間
        /// </summary>
        public static Size MakeSafe
            (this Size size, int minimum = 1, int maximum = 32767)
            => new(size.Width.MakeSafe(minimum, maximum),
                size.Height.MakeSafe(minimum, maximum));

        /// <summary>
        /// Converts the single factor to ScaleFactor2D and defers to the matching two-axis
        /// overload; the same holds for the five overloads below.
        /// </summary>
        public static Point Scale
            (this ScaleFactor factor, Point value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        public static PointF Scale
            (this ScaleFactor factor, PointF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        public static Rectangle Scale
            (this ScaleFactor factor, Rectangle value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        public static RectangleF Scale
            (this ScaleFactor factor, RectangleF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        public static Size Scale
            (this ScaleFactor factor, Size value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        public static SizeF Scale
            (this ScaleFactor factor, SizeF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => Scale((ScaleFactor2D)factor, value, action, rounding);

        /// <summary>
        /// Each coordinate is scaled by its own axis with the given action and rounding.
        /// </summary>
        public static Point Scale
            (this ScaleFactor2D factor, Point value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => new(factor.X.Scale(value.X, action, rounding),
                factor.Y.Scale(value.Y, action, rounding));

        public static PointF Scale
            (this ScaleFactor2D factor, PointF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => new(factor.X.Scale(value.X, action, rounding),
                factor.Y.Scale(value.Y, action, rounding));

        /// <summary>
        /// Location and size are scaled and rounded separately, so the right edge need not equal
        /// the scaled right edge. For example, X 1 and Width 1 at 1.5 round to X 2 and Width 2,
        /// giving right edge 4, while scaling the right edge 2 gives 3.
        /// </summary>
        public static Rectangle Scale
            (this ScaleFactor2D factor, Rectangle value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => new(factor.X.Scale(value.X, action, rounding),
                factor.Y.Scale(value.Y, action, rounding),
                factor.X.Scale(value.Width, action, rounding),
                factor.Y.Scale(value.Height, action, rounding));

        /// <summary>
        /// With the default of no rounding, X 1 and Width 1 at 1.5 stay 1.5 and 1.5, so the right
        /// edge is 3.
        /// </summary>
        public static RectangleF Scale
            (this ScaleFactor2D factor, RectangleF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => new(factor.X.Scale(value.X, action, rounding),
                factor.Y.Scale(value.Y, action, rounding),
                factor.X.Scale(value.Width, action, rounding),
                factor.Y.Scale(value.Height, action, rounding));

        /// <summary>
        /// Width goes with X and Height with Y; the bitmap resampling in the Label and PictureBox
        /// extensions gets its target size from this overload.
        /// </summary>
        public static Size Scale
            (this ScaleFactor2D factor, Size value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => new(factor.X.Scale(value.Width, action, rounding),
                factor.Y.Scale(value.Height, action, rounding));

        public static SizeF Scale
            (this ScaleFactor2D factor, SizeF value,
            ScaleFactorAction action = ScaleFactorAction.Scale,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => new(factor.X.Scale(value.Width, action, rounding),
                factor.Y.Scale(value.Height, action, rounding));

        /// <summary>
        /// Width becomes X and Height becomes Y.
        /// </summary>
        public static ScaleFactor2D ToScaleFactor2D(this Size factor)
            => new(factor.Width, factor.Height);

        public static ScaleFactor2D ToScaleFactor2D(this SizeF factor)
            => new(factor.Width, factor.Height);

        /// <summary>
        /// Each axis is converted to int with the given rounding, away from zero by default.
        /// </summary>
        public static Size ToSize(this ScaleFactor2D factor,
            ScaleFactorRounding rounding = ScaleFactorRounding.RoundAwayFromZero)
            => new(factor.X.ToInt32(rounding), factor.Y.ToInt32(rounding));

        /// <summary>
        /// Each axis becomes a float, with no rounding unless one is requested.
        /// </summary>
        public static SizeF ToSizeF(this ScaleFactor2D factor,
            ScaleFactorRounding rounding = ScaleFactorRounding.None)
            => new(factor.X.ToSingle(rounding), factor.Y.ToSingle(rounding));
    }
}
