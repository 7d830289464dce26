// Stand-in for the CAD system: a list of objects (the pieces of an exploded block reference, say).
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DBObjectCollection : IEnumerable, System.IDisposable
    {
        private readonly List<DBObject> objects = new List<DBObject>();

        public int Count => objects.Count;

        public DBObject this[int index] => objects[index];

        public int Add(DBObject value)
        {
            objects.Add(value);
            return objects.Count - 1;
        }

        public bool Contains(DBObject value) => objects.Contains(value);

        public void Remove(DBObject value) => objects.Remove(value);

        public IEnumerator GetEnumerator() => objects.GetEnumerator();

        public void Dispose()
        {
        }
    }
}
