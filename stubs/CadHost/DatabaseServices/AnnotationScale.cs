// Stand-in for the CAD system: an annotation scale of the drawing's scale list: paper units to drawing
// units. A temporary scale comes from an external reference. Drawing file records:
//   SCALE <paper units> <drawing units> <name>       a scale of the list, in its order
//   XREFSCALE <paper units> <drawing units> <name>   a scale brought in by an external reference
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AnnotationScale : ObjectContext
    {
        public double PaperUnits { get; set; } = 1;

        public double DrawingUnits { get; set; } = 1;

        /// <summary>Paper units over drawing units.</summary>
        public double Scale => PaperUnits / DrawingUnits;

        public bool IsTemporaryScale { get; internal set; }

        internal string ToRecord()
        {
            return (IsTemporaryScale ? "XREFSCALE " : "SCALE ") + PaperUnits.ToString("R", System.Globalization.CultureInfo.InvariantCulture) + " "
                + DrawingUnits.ToString("R", System.Globalization.CultureInfo.InvariantCulture) + " " + Name;
        }
    }
}
