// Stand-in for the CAD system: an entity's colour (as its RGB value).
namespace Autodesk.AutoCAD.Colors
{
    public sealed class Color
    {
        private Color(System.Drawing.Color value)
        {
            ColorValue = value;
        }

        public System.Drawing.Color ColorValue { get; }

        public static Color FromColor(System.Drawing.Color value)
        {
            return new Color(value);
        }

        public static Color FromEntityColor(EntityColor color)
        {
            int rgb = color.IsByAci ? EntityColor.LookUpRgb((byte)color.Value) : color.Value;
            return new Color(System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(rgb)));
        }

        public override string ToString()
        {
            return ColorValue.R + "," + ColorValue.G + "," + ColorValue.B;
        }
    }
}
