// Stand-in for the CAD system: the text style that drawn text takes (from a text style record).

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class TextStyle
    {
        public string StyleName { get; set; }

        public string FileName { get; set; }

        public string BigFontFileName { get; set; }

        public FontDescriptor Font { get; set; }

        public double TextSize { get; set; }

        public double XScale { get; set; } = 1;

        public double ObliquingAngle { get; set; }

        public bool Vertical { get; set; }
    }
}
