// Stand-in for the CAD system: an object of the drawing database.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class DBObject
    {
        public ObjectId ObjectId { get; internal set; }
    }
}
