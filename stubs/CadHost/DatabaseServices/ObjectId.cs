// Stand-in for the CAD system: the id of an object of an open drawing database (its handle there).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct ObjectId
    {
        internal ObjectId(Database database, long handle)
        {
            Database = database;
            Handle = handle;
        }

        public static ObjectId Null => default(ObjectId);

        public bool IsNull => Database == null;

        public Database Database { get; }

        internal long Handle { get; }

        public DBObject GetObject(OpenMode mode)
        {
            return Database.GetObject(this);
        }

        public override string ToString()
        {
            return "(" + Handle.ToString("X") + ")";
        }
    }
}
