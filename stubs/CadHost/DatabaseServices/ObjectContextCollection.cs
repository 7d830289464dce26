// Stand-in for the CAD system: the contexts of one kind in a drawing (the annotation scales).
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ObjectContextCollection : IEnumerable<ObjectContext>
    {
        private readonly List<ObjectContext> contexts = new List<ObjectContext>();

        internal ObjectContextCollection(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public ObjectContext CurrentContext { get; set; }

        public void AddContext(ObjectContext context)
        {
            if (HasContext(context.Name))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.DuplicateKey);
            context.CollectionName = Name;
            context.UniqueIdentifier = (System.IntPtr)(contexts.Count + 1);
            contexts.Add(context);
        }

        public bool HasContext(string name) => contexts.Any(c => c.Name == name);

        public ObjectContext GetContext(string name) => contexts.FirstOrDefault(c => c.Name == name);

        public void RemoveContext(string name) => contexts.RemoveAll(c => c.Name == name);

        public IEnumerator<ObjectContext> GetEnumerator() => contexts.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
