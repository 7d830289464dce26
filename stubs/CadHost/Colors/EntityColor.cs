// Stand-in for the CAD system: a colour as stored with an entity, one int: the colour method in the top
// byte (0xC2 by RGB value, 0xC3 by index of the colour palette) and the value in the rest.
using System;

namespace Autodesk.AutoCAD.Colors
{
    public struct EntityColor
    {
        private static readonly int[] Basic = { 0x000000, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0xFFFFFF, 0x808080, 0xC0C0C0 };
        private static readonly int[] Levels = { 255, 165, 127, 76, 38 };
        private static readonly int[] Grays = { 51, 80, 105, 130, 190, 255 };

        public EntityColor(int value)
        {
            Value = value;
        }

        internal int Value { get; }

        internal bool IsByAci => (byte)(Value >> 24) == 0xC3;

        public short ColorIndex => IsByAci ? (short)(Value & 0xFFFF) : (short)-1;

        public bool IsByLayer => IsByAci && ColorIndex == 256;

        public bool IsByBlock => IsByAci && ColorIndex == 0;

        /// <summary>
        /// The RGB value (0xRRGGBB) of a palette index: 1-9 the basic colours, 10-249 24 hues in 15 degree
        /// steps at five levels of brightness (odd indexes paler), 250-255 greys.
        /// </summary>
        public static int LookUpRgb(byte colorIndex)
        {
            if (colorIndex < 10)
                return Basic[colorIndex];
            if (colorIndex >= 250)
                return Grays[colorIndex - 250] * 0x010101;
            int level = Levels[colorIndex % 10 / 2];
            double hue = (colorIndex / 10 - 1) * 15 / 60.0;
            int rgb = 0;
            foreach (double own in new[] { 0.0, 2.0, 4.0 }) // the hues of red, green and blue
            {
                double distance = (hue - own + 6) % 6;
                distance = Math.Min(distance, 6 - distance);
                double c = level * Math.Min(1, Math.Max(0, 2 - distance));
                if (colorIndex % 2 == 1)
                    c += (level - c) / 2;
                rgb = rgb << 8 | (int)Math.Round(c);
            }
            return rgb;
        }
    }
}
