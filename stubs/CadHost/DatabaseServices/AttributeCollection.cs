// Stand-in for the CAD system: the attributes of a block reference, by id.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class AttributeCollection : IEnumerable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();

        public int Count => ids.Count;

        public IEnumerator GetEnumerator()
        {
            return ids.GetEnumerator();
        }
    }
}
