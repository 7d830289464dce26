// Stand-in for the CAD system: the ids of cloned objects: source id to the id of its clone.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class IdMapping : IEnumerable<IdPair>, System.IDisposable
    {
        private readonly Dictionary<ObjectId, IdPair> pairs = new Dictionary<ObjectId, IdPair>();

        public IdPair this[ObjectId key] => pairs[key];

        public void Add(IdPair pair) => pairs[pair.Key] = pair;

        public bool Contains(ObjectId key) => pairs.ContainsKey(key);

        /// <summary>The pair of the source id (the id itself, not cloned, when it has none).</summary>
        public IdPair Lookup(ObjectId key) => pairs.TryGetValue(key, out IdPair p) ? p : new IdPair(key, ObjectId.Null, false);

        public Database OriginalDatabase { get; internal set; }

        public Database DestinationDatabase { get; internal set; }

        public IEnumerator<IdPair> GetEnumerator() => pairs.Values.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public void Dispose()
        {
        }
    }
}
