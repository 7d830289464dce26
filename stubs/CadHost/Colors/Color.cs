// Stand-in for the CAD system: an entity's colour (as its RGB value).
using System;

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

        private ColorMethod method = ColorMethod.ByColor;

        /// <summary>The palette index (256 by layer, 0 by block) of a colour given by index.</summary>
        public short ColorIndex { get; private set; } = -1;

        public bool IsByLayer => method == ColorMethod.ByLayer;

        public bool IsByBlock => method == ColorMethod.ByBlock;

        public EntityColor EntityColor => method == ColorMethod.ByColor
            ? new EntityColor(unchecked((int)0xC2000000) | (ColorValue.ToArgb() & 0xFFFFFF))
            : new EntityColor(unchecked((int)0xC3000000) | (ushort)ColorIndex);

        /// <summary>A colour by palette index (256 by layer, 0 by block).</summary>
        public static Color FromColorIndex(ColorMethod colorMethod, short colorIndex)
        {
            var c = new Color(System.Drawing.Color.FromArgb(EntityColor.LookUpRgb((byte)Math.Min(255, Math.Max(0, (int)colorIndex)))));
            c.ColorIndex = colorIndex;
            c.method = colorIndex == 256 ? ColorMethod.ByLayer : colorIndex == 0 ? ColorMethod.ByBlock : ColorMethod.ByAci;
            return c;
        }

        public static Color FromColor(System.Drawing.Color value)
        {
            return new Color(value);
        }

        public static Color FromEntityColor(EntityColor color)
        {
            if (color.IsByAci)
                return FromColorIndex(ColorMethod.ByAci, (short)(color.Value & 0xFFFF));
            return new Color(System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(color.Value)));
        }

        public override string ToString()
        {
            return ColorValue.R + "," + ColorValue.G + "," + ColorValue.B;
        }
    }
}
