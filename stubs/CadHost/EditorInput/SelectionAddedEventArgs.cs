// Stand-in for the CAD system: objects about to be added to a selection; a handler may take some out.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionAddedEventArgs : System.EventArgs
    {
        internal SelectionAddedEventArgs(ObjectId[] added)
        {
            AddedObjects = new SelectionSet(added);
        }

        public SelectionSet AddedObjects { get; }

        internal HashSet<int> Removed { get; } = new HashSet<int>();

        public void Remove(int index)
        {
            Removed.Add(index);
        }
    }
}
