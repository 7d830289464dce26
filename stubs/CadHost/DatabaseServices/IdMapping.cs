// Stand-in for the CAD system: the copies that a clone made, by the id of each original.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class IdMapping : System.IDisposable
    {
        private readonly Dictionary<ObjectId, IdPair> pairs = new Dictionary<ObjectId, IdPair>();

        public IdPair this[ObjectId key] => pairs[key];

        internal void Add(IdPair pair)
        {
            pairs[pair.Key] = pair;
        }

        public void Dispose()
        {
        }
    }
}
