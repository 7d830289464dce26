// Stand-in for the CAD system: an object of the drawing database, with its extended data (xdata):
// groups of typed values, each led by the name (code 1001) of a registered application.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class DBObject : Drawable
    {
        protected DBObject()
        {
        }

        protected internal DBObject(IntPtr unmanagedObjPtr, bool autoDelete)
            : base(unmanagedObjPtr, autoDelete)
        {
        }

        public ObjectId Id => ObjectId;

        /// <summary>The object that owns this one (a block, a table, a dictionary).</summary>
        public ObjectId OwnerId { get; internal set; }

        public ObjectId ExtensionDictionary { get; internal set; }

        public void CreateExtensionDictionary()
        {
            if (ExtensionDictionary.IsNull)
            {
                var dictionary = new DBDictionary { OwnerId = ObjectId };
                ExtensionDictionary = Database.AddObject(dictionary, 0);
            }
        }

        public AnnotativeStates Annotative { get; set; } = AnnotativeStates.NotApplicable;

        /// <summary>The annotation scales of an annotative object, by name.</summary>
        internal List<string> Contexts { get; private set; } = new List<string>();

        public bool HasContext(ObjectContext context) => Contexts.Contains(context.Name);

        public void AddContext(ObjectContext context)
        {
            if (!HasContext(context))
                Contexts.Add(context.Name);
        }

        public void RemoveContext(ObjectContext context) => Contexts.Remove(context.Name);

        public bool HasFields => false;

        public bool IsWriteEnabled { get; internal set; } = true;

        public bool IsAProxy => this is ProxyEntity;

        public void UpgradeOpen() => IsWriteEnabled = true;

        public void DowngradeOpen() => IsWriteEnabled = false;

        public void Erase() => Erase(true);

        /// <summary>True for an object of a class that a plug-in defines (here: a proxy of one).</summary>
        public static bool IsCustomObject(ObjectId id) => !id.IsNull && id.Database.GetObject(id) is ProxyEntity;

        private TypedValue[] xdata = new TypedValue[0];

        public ObjectId ObjectId { get; internal set; }

        public Database Database => ObjectId.Database ?? ObjectOwner;

        /// <summary>All xdata. Setting it replaces the groups of the applications that it names and keeps the others;
        /// a group with the name alone removes that application's xdata. Each application must be in the regapp table.</summary>
        public ResultBuffer XData
        {
            get { return xdata.Length == 0 ? null : new ResultBuffer(xdata); }
            set
            {
                // A string value (code 1000) is kept as the text of what it was given (a handle, say).
                var groups = Groups((value?.AsArray() ?? new TypedValue[0]).Select(v => v.TypeCode == (short)DxfCode.ExtendedDataAsciiString && !(v.Value is string)
                    ? new TypedValue(v.TypeCode, Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture)) : v).ToArray());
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
            copy.Contexts = new List<string>(Contexts);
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

        public bool IsErased { get; internal set; }

        public Handle Handle => ObjectId.Handle;

        /// <summary>The protocol extension of the class that the object answers to (3D solids: the interference check); zero for none.</summary>
        public IntPtr QueryX(Autodesk.AutoCAD.Runtime.RXClass protocolClass)
        {
            return this is Solid3d && protocolClass.Type.IsAssignableFrom(typeof(InterferenceProtocolExtension)) ? InterferenceProtocolExtension.Solids.Pointer : IntPtr.Zero;
        }


        /// <summary>Marks the object erased (undone with the transaction that opened it for write).</summary>
        public void Erase(bool erasing)
        {
            foreach (ObjectOverrule overrule in Overrule.For<ObjectOverrule>(this))
            {
                overrule.Erase(this, erasing);
                return;
            }
            EraseCore(erasing);
        }

        internal void EraseCore(bool erasing)
        {
            IsErased = erasing;
        }

        /// <summary>A copy of the object outside any drawing (no id, no owner; its xdata goes with it).</summary>
        public virtual object Clone()
        {
            DBObject copy = Snapshot();
            copy.ObjectId = ObjectId.Null;
            copy.OwnerId = ObjectId.Null;
            copy.ExtensionDictionary = ObjectId.Null;
            copy.IsErased = false;
            copy.ObjectOwner = Database;
            return copy;
        }

        /// <summary>The drawing whose records (layers, styles, blocks) a copy outside any drawing still names.</summary>
        internal Database ObjectOwner { get; set; }
    }
}
