// Stand-in for the CAD system: a context of annotative objects (an annotation scale).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class ObjectContext : Autodesk.AutoCAD.Runtime.DisposableWrapper
    {
        public string Name { get; set; }

        public string CollectionName { get; internal set; } = "ACDB_ANNOTATIONSCALES";

        public System.IntPtr UniqueIdentifier { get; internal set; }
    }
}
