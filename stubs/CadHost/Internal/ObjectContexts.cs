// Stand-in for the CAD system: the annotation contexts that an object carries.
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
    }
}
