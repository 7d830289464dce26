// Stand-in for the CAD system: one line of a multiline style, at its offset from the style's centre.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class MlineStyleElement
    {
        public MlineStyleElement(double offset, Color color)
        {
            Offset = offset;
            Color = color;
        }

        public MlineStyleElement(double offset, Color color, ObjectId linetypeId)
            : this(offset, color)
        {
            LinetypeId = linetypeId;
        }

        public ObjectId LinetypeId { get; set; }

        public double Offset { get; set; }

        public Color Color { get; set; }
    }
}
