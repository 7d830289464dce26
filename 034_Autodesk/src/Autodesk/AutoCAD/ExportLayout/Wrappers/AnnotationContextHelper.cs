using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class AnnotationContextHelper
    {
        /// <summary>
        /// Takes every annotation scale off the object, which then shows at its stored size.
        /// </summary>
        public static void RemoveAllContexts(DBObject obj)
        {
            ObjectContextCollection scales = obj.Database.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES");
            foreach (ObjectContext context in scales)
            {
                if (obj.HasContext(context))
                {
                    obj.RemoveContext(context);
                }
            }
        }
    }
}
