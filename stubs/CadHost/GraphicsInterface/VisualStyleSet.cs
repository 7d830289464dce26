// Stand-in for the CAD system: a temporary colour override of a set of entities on the screen. There
// is no screen: the set only keeps which entities it colours and with which colour.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public sealed class VisualStyleSet : System.IDisposable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();

        internal Autodesk.AutoCAD.Colors.Color Color { get; private set; }

        internal IEnumerable<ObjectId> Ids => ids;

        /// <summary>Colours the entities; those in the other set leave it.</summary>
        public void Intialize(ObjectIdCollection objectIds, VisualStyleSet other, Autodesk.AutoCAD.Colors.Color color)
        {
            Color = color;
            Replace(objectIds, other);
        }

        /// <summary>Takes the entities into this set, out of the other one.</summary>
        public void Replace(ObjectIdCollection objectIds, VisualStyleSet other)
        {
            foreach (ObjectId id in objectIds)
            {
                other?.ids.Remove(id);
                if (!ids.Contains(id))
                    ids.Add(id);
            }
        }

        public void RemoveAll()
        {
            ids.Clear();
        }

        public void Dispose()
        {
            ids.Clear();
        }
    }
}
