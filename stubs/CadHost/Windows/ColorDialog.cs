// Stand-in for the CAD system: its colour dialog. Plug-ins also use it to turn a stored colour into
// one they can paint with (through Color), which is all that is called of it.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Windows
{
    public class ColorDialog
    {
        public bool IncludeByBlockByLayer { get; set; } = true;

        public Color Color { get; set; }
    }
}
