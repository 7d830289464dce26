// Stand-in for the CAD system: the answer to a nested entity pick: the entity and the block
// references that hold it, innermost first.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptNestedEntityResult : PromptEntityResult
    {
        private readonly ObjectId[] containers;

        internal PromptNestedEntityResult(PromptStatus status, ObjectId objectId, ObjectId[] containers, string stringResult = null)
            : base(status, objectId, stringResult)
        {
            this.containers = containers;
        }

        /// <summary>From the nested entity's block to the current space: the containers' transforms, innermost first.</summary>
        public Matrix3d Transform
        {
            get
            {
                Matrix3d m = Matrix3d.Identity;
                foreach (ObjectId c in containers)
                    if (c.Database.GetObject(c) is BlockReference r)
                        m = m.PostMultiplyBy(r.BlockTransform);
                return m;
            }
        }

        public ObjectId[] GetContainers()
        {
            return (ObjectId[])containers.Clone();
        }
    }
}
