// Stand-in for the CAD system: a hatch; an associative one follows the objects of its boundary.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Hatch : Entity
    {
        private List<ObjectId> boundary = new List<ObjectId>();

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
