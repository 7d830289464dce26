// Stand-in for the CAD system: the contexts of one kind in a drawing, in order (the annotation scales).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ObjectContextCollection : IEnumerable<ObjectContext>
    {
        internal List<ObjectContext> Contexts { get; } = new List<ObjectContext>();

        /// <summary>The context of that name (case ignored); null when there is none.</summary>
        public ObjectContext GetContext(string name)
        {
            return Contexts.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator<ObjectContext> GetEnumerator()
        {
            return Contexts.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
