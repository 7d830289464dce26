// Stand-in for the CAD system: one entity of a selection set, picked whole.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectedObject
    {
        internal SelectedObject(ObjectId id)
        {
            ObjectId = id;
        }

        public ObjectId ObjectId { get; }

        /// <summary>The parts of the entity that were picked; null: the entity was picked whole.</summary>
        public SelectedSubObject[] GetSubentities()
        {
            return null;
        }
    }
}
