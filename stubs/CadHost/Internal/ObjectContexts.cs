// Stand-in for the CAD system: the annotation contexts that an object carries. Drawing file record:
// ANNOSCALE <handle> <scale name> makes the object annotative and gives it that scale.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class ObjectContexts
    {
        /// <summary>The contexts of the named collection that the object has.</summary>
        public static List<ObjectContext> GetContexts(DBObject obj, string collectionName)
        {
            ObjectContextCollection collection = obj.Database.ObjectContextManager.GetContextCollection(collectionName);
            return collection == null ? new List<ObjectContext>() : collection.Where(obj.HasContext).ToList();
        }

        public static bool HasContext(DBObject obj, ObjectContext context) => obj.HasContext(context);

        public static void AddContext(DBObject obj, ObjectContext context) => obj.AddContext(context);

        public static void RemoveContext(DBObject obj, ObjectContext context) => obj.RemoveContext(context);
    }
}
