// Stand-in for the CAD system: the clip of a block reference (the SPATIAL entry of its filter dictionary).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices.Filters
{
    public class SpatialFilter : DBObject
    {
        public SpatialFilterDefinition Definition { get; set; }

        public Matrix3d OriginalInverseBlockTransform { get; set; } = Matrix3d.Identity;

        public void CopyFrom(Autodesk.AutoCAD.Runtime.RXObject source)
        {
            var s = (SpatialFilter)source;
            Definition = s.Definition;
            OriginalInverseBlockTransform = s.OriginalInverseBlockTransform;
        }
    }
}
