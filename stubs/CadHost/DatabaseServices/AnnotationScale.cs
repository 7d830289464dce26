// Stand-in for the CAD system: an annotation scale: paper units to drawing units.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class AnnotationScale : ObjectContext
    {
        public double PaperUnits { get; set; } = 1;

        public double DrawingUnits { get; set; } = 1;

        /// <summary>Paper units over drawing units.</summary>
        public double Scale => PaperUnits / DrawingUnits;
    }
}
