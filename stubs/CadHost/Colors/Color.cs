// Stand-in for the CAD system: an entity's colour (as its RGB value).
namespace Autodesk.AutoCAD.Colors
{
    public sealed class Color
    {
        private Color(System.Drawing.Color value)
        {
            ColorValue = value;
        }

        /// <summary>Black, until the host fills it in.</summary>
        public Color()
        {
            ColorValue = System.Drawing.Color.Black;
        }

        public System.Drawing.Color ColorValue { get; internal set; }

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
