// Stand-in for the CAD system: the entities under the cursor, each by its path from model space.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class InputPointContext
    {
        private readonly FullSubentityPath[] picked;

        internal InputPointContext(FullSubentityPath[] picked)
        {
            this.picked = picked;
        }

        public FullSubentityPath[] GetPickedEntities()
        {
            return (FullSubentityPath[])picked.Clone();
        }
    }
}
