// Stand-in for the CAD system: the id of an object of an open drawing database (its handle there).
using System.Linq;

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

        /// <summary>True when the id names an object of its drawing that is not erased.</summary>
        public bool IsValid
        {
            get
            {
                ObjectId id = this;
                return !IsNull && Database.Objects.Any(o => o.ObjectId == id && !o.IsErased);
            }
        }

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

        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode);

        public bool IsErased => !IsNull && Database.GetObject(this).IsErased;

        /// <summary>Erased, or owned by an erased object.</summary>
        public bool IsEffectivelyErased => IsErased || (!IsNull && !Database.GetObject(this).OwnerId.IsNull && Database.GetObject(this).OwnerId.IsEffectivelyErased);

        public bool IsResident => !IsNull;

        public Autodesk.AutoCAD.Runtime.RXClass ObjectClass => Database.GetObject(this).GetRXClass();

        /// <summary>The id itself: there are no redirected (xref edit) ids here.</summary>
        public ObjectId ConvertToRedirectedId() => this;
    }
}
