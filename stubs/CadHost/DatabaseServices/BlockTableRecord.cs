// Stand-in for the CAD system: a space of the drawing (model space), which lists its entities.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockTableRecord : DBObject, IEnumerable<ObjectId>
    {
        internal List<ObjectId> Entities { get; } = new List<ObjectId>();

        public IEnumerator<ObjectId> GetEnumerator()
        {
            return Entities.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
