// Stand-in for the CAD system: a hatch: a pattern or solid fill inside boundaries (drawn by its boundary here);
// an associative one follows the objects of its boundary.
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Hatch : Entity
    {
        private List<ObjectId> boundary = new List<ObjectId>();

        public bool IsSolidFill { get; set; }

        public bool IsGradient { get; set; }

        public double PatternScale { get; set; } = 1;

        public double PatternSpace { get; set; } = 1;

        public HatchPatternType PatternType { get; set; } = HatchPatternType.PreDefined;

        public bool Associative { get; set; }

        public ObjectIdCollection GetAssociatedObjectIds()
        {
            var ids = new ObjectIdCollection();
            foreach (ObjectId id in boundary)
                ids.Add(id);
            return ids;
        }

        internal override void CopyCollections()
        {
            base.CopyCollections();
            boundary = new List<ObjectId>(boundary);
        }
    }
}
