// Stand-in for the CAD system: the answer to a nested entity pick: the entity and the block
// references that hold it, innermost first.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptNestedEntityResult : PromptResult
    {
        private readonly ObjectId[] containers;

        internal PromptNestedEntityResult(PromptStatus status, ObjectId objectId, ObjectId[] containers)
            : base(status, null)
        {
            ObjectId = objectId;
            this.containers = containers;
        }

        public ObjectId ObjectId { get; }

        public ObjectId[] GetContainers()
        {
            return (ObjectId[])containers.Clone();
        }
    }
}
