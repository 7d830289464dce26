// Stand-in for the CAD system: a text style: its font and sizes.
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Holds a text style's font files, sizes and flags as plain properties.
    /// </summary>
    public sealed class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "txt";

        public string BigFontFileName { get; set; } = "";

        public FontDescriptor Font { get; set; }

        public double TextSize { get; set; }

        public double PriorSize { get; set; } = 2.5;

        public double XScale { get; set; } = 1;

        public double ObliquingAngle { get; set; }

        public bool IsVertical { get; set; }

        public bool IsShapeFile { get; set; }

        public int FlagBits { get; set; }
    }
}
