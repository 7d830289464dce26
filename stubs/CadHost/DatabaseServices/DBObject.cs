// Stand-in for the CAD system: an object of the drawing database, with its extended data (xdata):
// groups of typed values, each led by the name (code 1001) of a registered application.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class DBObject : IDisposable
    {
        private TypedValue[] xdata = new TypedValue[0];

        public ObjectId ObjectId { get; internal set; }

        public Database Database => ObjectId.Database;

        /// <summary>All xdata. Setting it replaces the groups of the applications that it names and keeps the others;
        /// a group with the name alone removes that application's xdata. Each application must be in the regapp table.</summary>
        public ResultBuffer XData
        {
            get { return xdata.Length == 0 ? null : new ResultBuffer(xdata); }
            set
            {
                var groups = Groups(value?.AsArray() ?? new TypedValue[0]);
                foreach (string app in groups.Select(g => (string)g[0].Value))
                    if (Database != null && !Database.HasRegApp(app))
                        throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.RegisteredApplicationIdNotFound);
                var names = new HashSet<string>(groups.Select(g => (string)g[0].Value), StringComparer.OrdinalIgnoreCase);
                xdata = Groups(xdata).Where(g => !names.Contains((string)g[0].Value))
                    .Concat(groups.Where(g => g.Count > 1)).SelectMany(g => g).ToArray();
            }
        }

        public ResultBuffer GetXDataForApplication(string applicationName)
        {
            var group = Groups(xdata).FirstOrDefault(g => string.Equals((string)g[0].Value, applicationName, StringComparison.OrdinalIgnoreCase));
            return group == null ? null : new ResultBuffer(group.ToArray());
        }

        private static List<List<TypedValue>> Groups(TypedValue[] values)
        {
            var groups = new List<List<TypedValue>>();
            foreach (TypedValue v in values)
            {
                if (v.TypeCode == (short)DxfCode.ExtendedDataRegAppName)
                    groups.Add(new List<TypedValue>());
                else if (groups.Count == 0)
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidDxfCode);
                groups[groups.Count - 1].Add(v);
            }
            return groups;
        }

        /// <summary>A copy of this object's state, which a transaction keeps to undo its changes.</summary>
        internal DBObject Snapshot()
        {
            var copy = (DBObject)MemberwiseClone();
            copy.CopyCollections();
            return copy;
        }

        /// <summary>Puts back the state of a snapshot.</summary>
        internal void Restore(DBObject snapshot)
        {
            for (Type t = GetType(); t != typeof(object); t = t.BaseType)
                foreach (FieldInfo f in t.GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly))
                    f.SetValue(this, f.GetValue(snapshot));
        }

        /// <summary>Gives a snapshot its own copies of the collections that the object changes in place.</summary>
        internal virtual void CopyCollections()
        {
        }

        public bool IsErased { get; private set; }

        /// <summary>Marks the object erased (undone with the transaction that opened it for write).</summary>
        public void Erase(bool erasing)
        {
            IsErased = erasing;
        }

        /// <summary>True for an object of a class that a plug-in defines; the stand-in's objects are all its own.</summary>
        public static bool IsCustomObject(ObjectId id)
        {
            return false;
        }

        public void Dispose()
        {
        }
    }
}
