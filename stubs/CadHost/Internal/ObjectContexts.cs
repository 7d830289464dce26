// Stand-in for the CAD system: the contexts (annotation scales) of an annotative object. Drawing file
// record: ANNOSCALE <handle> <scale name> makes the object annotative and gives it that scale.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class ObjectContexts
    {
        public static List<ObjectContext> GetContexts(DBObject obj, string collectionName)
        {
            return obj.Contexts.Where(c => collectionName == ObjectContextManager.AnnotationScales).ToList();
        }

        public static bool HasContext(DBObject obj, ObjectContext context)
        {
            return obj.Contexts.Contains(context);
        }

        public static void AddContext(DBObject obj, ObjectContext context)
        {
            if (!obj.Contexts.Contains(context))
                obj.Contexts.Add(context);
        }

        public static void RemoveContext(DBObject obj, ObjectContext context)
        {
            obj.Contexts.Remove(context);
        }
    }
}
