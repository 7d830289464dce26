// Stand-in for the CAD system: one object of a selection set.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectedObject
    {
        internal SelectedObject(ObjectId objectId)
        {
            ObjectId = objectId;
        }

        public ObjectId ObjectId { get; }

        /// <summary>The parts of the object that were picked; null: the object was picked whole.</summary>
        public SelectedSubObject[] GetSubentities()
        {
            return null;
        }
    }
}
