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

        public ColorMethod ColorMethod { get; private set; } = ColorMethod.ByColor;

        /// <summary>The palette index: 256 ByLayer, 0 ByBlock.</summary>
        public short ColorIndex { get; private set; } = 7;

        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;

        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;

        public EntityColor EntityColor => ColorMethod == ColorMethod.ByColor
            ? new EntityColor(unchecked((int)0xC2000000) | (ColorValue.ToArgb() & 0xFFFFFF))
            : new EntityColor(unchecked((int)0xC3000000) | (ushort)ColorIndex);

        public static Color FromColorIndex(ColorMethod colorMethod, short colorIndex)
        {
            if (colorMethod == ColorMethod.ByLayer) colorIndex = 256;
            if (colorMethod == ColorMethod.ByBlock) colorIndex = 0;
            return new Color(System.Drawing.Color.FromArgb(EntityColor.LookUpRgb((byte)(colorIndex % 256)) | unchecked((int)0xFF000000)))
            {
                ColorMethod = colorMethod, ColorIndex = colorIndex,
            };
        }

        /// <summary>Reads the drawing file's form: BYLAYER (or -), BYBLOCK, a palette index or r,g,b.</summary>
        internal static Color Parse(string text)
        {
            if (text == "-" || text.Equals("BYLAYER", System.StringComparison.OrdinalIgnoreCase))
                return FromColorIndex(ColorMethod.ByLayer, 256);
            if (text.Equals("BYBLOCK", System.StringComparison.OrdinalIgnoreCase))
                return FromColorIndex(ColorMethod.ByBlock, 0);
            if (!text.Contains(","))
                return FromColorIndex(ColorMethod.ByAci, short.Parse(text, System.Globalization.CultureInfo.InvariantCulture));
            int[] c = System.Array.ConvertAll(text.Split(','), int.Parse);
            return FromColor(System.Drawing.Color.FromArgb(c[0], c[1], c[2]));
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
            if (ColorMethod != ColorMethod.ByColor)
                return IsByLayer ? "BYLAYER" : IsByBlock ? "BYBLOCK" : ColorIndex.ToString(System.Globalization.CultureInfo.InvariantCulture);
            return ColorValue.R + "," + ColorValue.G + "," + ColorValue.B;
        }
    }
}
