// Stand-in for the CAD system: a list of object ids.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ObjectIdCollection : Autodesk.AutoCAD.Runtime.DisposableWrapper, IEnumerable<ObjectId>
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();

        public ObjectIdCollection()
        {
        }

        public ObjectIdCollection(ObjectId[] values)
        {
            ids.AddRange(values);
        }

        public int Count => ids.Count;

        public ObjectId this[int index]
        {
            get { return ids[index]; }
            set { ids[index] = value; }
        }

        public int Add(ObjectId value)
        {
            ids.Add(value);
            return ids.Count - 1;
        }

        public bool Contains(ObjectId value) => ids.Contains(value);

        public int IndexOf(ObjectId value) => ids.IndexOf(value);

        public void Insert(int index, ObjectId value) => ids.Insert(index, value);

        public void Remove(ObjectId value) => ids.Remove(value);

        public void RemoveAt(int index) => ids.RemoveAt(index);

        public void Clear() => ids.Clear();

        public IEnumerator<ObjectId> GetEnumerator()
        {
            return ids.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
