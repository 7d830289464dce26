// Stand-in for the CAD system: the entities selected at a selection prompt.
using System.Collections;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionSet : IEnumerable
    {
        private readonly ObjectId[] ids;

        internal SelectionSet(ObjectId[] ids)
        {
            this.ids = ids;
        }

        public int Count => ids.Length;

        public SelectedObject this[int index] => new SelectedObject(ids[index]);

        public ObjectId[] GetObjectIds()
        {
            return (ObjectId[])ids.Clone();
        }

        public IEnumerator GetEnumerator()
        {
            return ids.Select(id => new SelectedObject(id)).GetEnumerator();
        }
    }
}
