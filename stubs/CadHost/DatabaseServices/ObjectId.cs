// Stand-in for the CAD system: the id of an object of an open drawing database (its handle there).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct ObjectId
    {
        internal ObjectId(Database database, long handle)
        {
            Database = database;
            Handle = new Handle(handle);
        }

        public static ObjectId Null => default(ObjectId);

        public bool IsNull => Database == null;

        public Database Database { get; }

        public Handle Handle { get; }

        public DBObject GetObject(OpenMode mode)
        {
            return Database.GetObject(this);
        }

        public static bool operator ==(ObjectId a, ObjectId b)
        {
            return a.Database == b.Database && a.Handle.Value == b.Handle.Value;
        }

        public static bool operator !=(ObjectId a, ObjectId b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is ObjectId && this == (ObjectId)obj;
        }

        public override int GetHashCode()
        {
            return Handle.Value.GetHashCode();
        }

        public override string ToString()
        {
            return "(" + Handle + ")";
        }
    }
}
