/*
 * Wraps a native dimension-association object for managed code. Each instance member gets the
 * native pointer from GetImpObj, passes it with its arguments to a Module1 entry point, then calls
 * GC.KeepAlive(this). Many of these calls hand the returned status to Interop.Check, while the
 * readers convert the native result to the managed type. The constructor hands the native pointer
 * and autoDelete to the DBObject base, which holds the pointer that GetImpObj later reads. Two
 * static members work from a Database or an ObjectId instead: UpdateAllDimensions, and
 * GetDimensionAssociationId, which finds the association through the dimension's extension
 * dictionary.
 */
using System;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    [Wrapper("AcDbDimAssoc")]
    public class DimensionAssociation : DBObject
    {
        /// <summary>
        /// A mutable public static field, not a constant, so any code can change the value at run
        /// time.
        /// </summary>
        public static int MaxPointRefs = 4;

        /// <summary>
        /// Reinterprets the base wrapper's UnmanagedObject handle as the native pointer; the cast
        /// checks nothing, so the wrapped object must really be of that native class.
        /// </summary>
        internal unsafe AcDbDimAssoc* GetImpObj()
        {
            AcDbDimAssoc* result = (AcDbDimAssoc*)(void*)UnmanagedObject;
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// Wraps a native object that already exists; both arguments go unchanged to the DBObject
        /// base.
        /// </summary>
        protected internal DimensionAssociation(nint unmanagedObjPtr, bool autoDelete)
            : base(unmanagedObjPtr, autoDelete)
        {
        }

        public unsafe bool IsAssocFlagSet(DimensionAssociationFlags ptType)
        {
            // The native bool is turned into 0 or 1 and compared with zero again, so the result is
            // the native answer for the single flag ptType.
            int num = (Module1.xp(GetImpObj(), (int)ptType) ? 1 : 0);
            GC.KeepAlive(this);
            return (byte)num != 0;
        }

        public unsafe void SetAssocFlag(DimensionAssociationFlags ptType, bool value)
        {
            // KeepAlive after the call keeps this wrapper reachable until the native code has
            // returned, so it cannot be finalized while the pointer is still in use; most members
            // here end the same way.
            Interop.Check((int)Module1.xo(GetImpObj(), (int)ptType, value));
            GC.KeepAlive(this);
        }

        public unsafe DimensionAssociationFlags AssocFlags
        {
            get
            {
                // The native int is cast straight onto DimensionAssociationFlags, so the managed
                // enum must keep the native numbering.
                int result = Module1.xp(GetImpObj());
                GC.KeepAlive(this);
                return (DimensionAssociationFlags)result;
            }
            set
            {
                Module1.xo(GetImpObj(), (int)value);
                GC.KeepAlive(this);
            }
        }

        public unsafe DimensionAssociationRotatedDimType RotatedDimType
        {
            get
            {
                // Cast by numeric value in both directions (here and in the setter), so the two
                // RotatedDimType enums must keep the same numbering.
                global::AcDbDimAssoc.RotatedDimType result = Module1.xn(GetImpObj());
                GC.KeepAlive(this);
                return (DimensionAssociationRotatedDimType)result;
            }
            set
            {
                Interop.Check((int)Module1.xm(GetImpObj(), (global::AcDbDimAssoc.RotatedDimType)value));
                GC.KeepAlive(this);
            }
        }

        public unsafe void AddToPointRefReactor()
        {
            Interop.Check((int)Module1.xl(GetImpObj()));
            GC.KeepAlive(this);
        }

        public unsafe void AddToDimensionReactor(bool isAdd)
        {
            Interop.Check((int)Module1.xk(GetImpObj(), isAdd));
            GC.KeepAlive(this);
        }

        public unsafe void RemovePointRef(int ptType)
        {
            Interop.Check((int)Module1.xj(GetImpObj(), ptType));
            GC.KeepAlive(this);
        }

        public unsafe void UpdateDimension(bool update, bool skipReactors)
        {
            Interop.Check((int)Module1.xi(GetImpObj(), update, skipReactors));
            GC.KeepAlive(this);
        }

        public unsafe void RemoveAssociativity(bool force)
        {
            Interop.Check((int)Module1.xh(GetImpObj(), force));
            GC.KeepAlive(this);
        }

        public unsafe bool IsTransSpatial
        {
            get
            {
                int num = (Module1.xg(GetImpObj()) ? 1 : 0);
                GC.KeepAlive(this);
                return (byte)num != 0;
            }
            set
            {
                Interop.Check((int)Module1.xf(GetImpObj(), value));
                GC.KeepAlive(this);
            }
        }

        public unsafe void StartCmdWatcher()
        {
            Interop.Check((int)Module1.xe(GetImpObj()));
            GC.KeepAlive(this);
        }

        public unsafe void StartOopsWatcher(bool bAddAll)
        {
            Interop.Check((int)Module1.xd(GetImpObj(), bAddAll));
            GC.KeepAlive(this);
        }

        public unsafe void RemoveOopsWatcher()
        {
            Module1.xc(GetImpObj());
            GC.KeepAlive(this);
        }

        public unsafe void RestoreAssocFromOopsWatcher()
        {
            Interop.Check((int)Module1.xb(GetImpObj()));
            GC.KeepAlive(this);
        }

        public unsafe bool HasOopsWatcher
        {
            get
            {
                int num = (Module1.xa(GetImpObj()) ? 1 : 0);
                GC.KeepAlive(this);
                return (byte)num != 0;
            }
        }

        public unsafe bool IsAllGeomErased
        {
            get
            {
                int num = (Module1.wx(GetImpObj()) ? 1 : 0);
                GC.KeepAlive(this);
                return (byte)num != 0;
            }
        }

        public unsafe void UpdateFillet(ObjectIdCollection ids)
        {
            // Hands over the collection's own native pointer, so ids must not be null or already
            // disposed when this is called.
            Interop.Check((int)Module1.ww(GetImpObj(), (NativeBlock24A*)(void*)((DisposableWrapper)ids).UnmanagedObject));
            GC.KeepAlive(this);
        }

        public unsafe void UpdateAssociativity(ObjectIdCollection ids)
        {
            Interop.Check((int)Module1.wv(GetImpObj(), (NativeBlock24A*)(void*)((DisposableWrapper)ids).UnmanagedObject));
            GC.KeepAlive(this);
        }

        public unsafe void UpdateXrefSubentPath()
        {
            Interop.Check((int)Module1.wu(GetImpObj()));
            GC.KeepAlive(this);
        }

        public unsafe void UpdateDueToMirror(bool wasInMirror)
        {
            Module1.wt(GetImpObj(), wasInMirror);
            GC.KeepAlive(this);
        }

        public static unsafe void UpdateAllDimensions(Database db)
        {
            // Static, so there is no wrapper to keep alive; db must be a live database whose
            // native pointer is valid.
            Interop.Check((int)Module1.acdbUpdateAllDimensions((AcDbDatabase*)(void*)db.UnmanagedObject));
        }
    
        /// <summary>
        /// The association of the dimension: the ACAD_DIMASSOC entry of its extension
        /// dictionary, or the null id when the dimension is not associative.
        /// </summary>
        public static ObjectId GetDimensionAssociationId(ObjectId dimId)
        {
            // A dimension without an extension dictionary has no association, so the null id
            // returns before anything else is opened.
            DBObject dim = dimId.GetObject(OpenMode.ForRead);
            if (dim.ExtensionDictionary.IsNull)
            {
                return ObjectId.Null;
            }
            var dictionary = (DBDictionary)dim.ExtensionDictionary.GetObject(OpenMode.ForRead);
            // Contains is checked first, so a dictionary without the entry gives ObjectId.Null
            // instead of reaching GetAt.
            return dictionary.Contains("ACAD_DIMASSOC") ? dictionary.GetAt("ACAD_DIMASSOC") : ObjectId.Null;
        }

        /// <summary>
        /// The objects whose geometry the dimension's points are associated with.
        /// </summary>
        public ObjectIdCollection DimAssocGeomIds { get; } = new ObjectIdCollection();
}
}
