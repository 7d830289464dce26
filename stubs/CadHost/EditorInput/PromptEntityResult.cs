// Stand-in for the CAD system: the answer to an entity pick: the entity, or the keyword typed.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, ObjectId objectId, string stringResult)
            : base(status, stringResult)
        {
            ObjectId = objectId;
        }

        public ObjectId ObjectId { get; }

        public Point3d PickedPoint => Point3d.Origin;
    }
}
