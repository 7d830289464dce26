// Stand-in for the CAD system: the context collections of a drawing.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ObjectContextManager
    {
        private readonly Dictionary<string, ObjectContextCollection> collections = new Dictionary<string, ObjectContextCollection>();

        internal ObjectContextManager()
        {
            var scales = new ObjectContextCollection("ACDB_ANNOTATIONSCALES");
            foreach (var s in new[] { ("1:1", 1.0, 1.0), ("1:2", 1.0, 2.0), ("1:5", 1.0, 5.0), ("1:10", 1.0, 10.0), ("1:20", 1.0, 20.0), ("1:50", 1.0, 50.0), ("1:100", 1.0, 100.0), ("2:1", 2.0, 1.0) })
                scales.AddContext(new AnnotationScale { Name = s.Item1, PaperUnits = s.Item2, DrawingUnits = s.Item3 });
            scales.CurrentContext = scales.GetContext("1:1");
            collections.Add(scales.Name, scales);
        }

        public ObjectContextCollection GetContextCollection(string collectionName) => collections.TryGetValue(collectionName, out ObjectContextCollection c) ? c : null;
    }
}
