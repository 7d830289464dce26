// Stand-in for the CAD system: the context collections of a drawing; the only one is the annotation
// scales, ACDB_ANNOTATIONSCALES.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ObjectContextManager
    {
        internal const string AnnotationScales = "ACDB_ANNOTATIONSCALES";

        internal ObjectContextCollection Scales { get; } = new ObjectContextCollection();

        /// <summary>The collection of that name; null for one the drawing doesn't have.</summary>
        public ObjectContextCollection GetContextCollection(string collectionName)
        {
            return collectionName == AnnotationScales ? Scales : null;
        }
    }
}
