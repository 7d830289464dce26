// Stand-in for the native half of the layout export module (the calls that part 034's wrappers make).
// A native pointer here is the GC handle of the host's managed object (DisposableWrapper.UnmanagedObject):
// the database calls read and write that drawing's system variables; a dimension association's native
// state (flags, rotated type, trans-spatial) is kept here by its pointer. Loading and unloading the
// module, and the reactor and watcher calls, have nothing to do here and succeed.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;

public static unsafe class Module1
{
    private sealed class DimAssocState
    {
        internal int Flags;
        internal AcDbDimAssoc.RotatedDimType RotatedType;
        internal bool TransSpatial;
    }

    private static readonly Dictionary<IntPtr, DimAssocState> dimAssocs = new Dictionary<IntPtr, DimAssocState>();

    private static Database Db(AcDbDatabase* db) => (Database)GCHandle.FromIntPtr((IntPtr)db).Target;

    private static Acad.ErrorStatus Set(AcDbDatabase* db, string name, object value)
    {
        Db(db).SetSystemVariable(name, value);
        return Acad.ErrorStatus.eOk;
    }

    private static DimAssocState State(AcDbDimAssoc* p)
    {
        if (!dimAssocs.TryGetValue((IntPtr)p, out DimAssocState s))
            dimAssocs[(IntPtr)p] = s = new DimAssocState();
        return s;
    }

    public static void InitializeApplication()
    {
    }

    public static void UninitializeApplication()
    {
    }

    /// <summary>Makes the viewport of that number current in the active layout (CVPORT).</summary>
    public static Acad.ErrorStatus acedSetCurrentVPort(int vpNumber)
    {
        Application.DocumentManager.MdiActiveDocument.Database.SetSystemVariable("CVPORT", (short)vpNumber);
        return Acad.ErrorStatus.eOk;
    }

    /// <summary>Switches the active layout to its model space (the viewport that was current stays).</summary>
    public static Acad.ErrorStatus acedMspaceModelDoc()
    {
        Database db = Application.DocumentManager.MdiActiveDocument.Database;
        if ((short)db.GetSystemVariable("CVPORT") == 1)
            db.SetSystemVariable("CVPORT", (short)2);
        return Acad.ErrorStatus.eOk;
    }

    public static Acad.ErrorStatus acdbSetPlotStyleMode(AcDbDatabase* db, bool value) => Set(db, "PSTYLEMODE", (short)(value ? 1 : 0));

    /// <summary>The dimensions have no cached block here: nothing is out of date.</summary>
    public static Acad.ErrorStatus acdbUpdateAllDimensions(AcDbDatabase* db) => Acad.ErrorStatus.eOk;

    public static short yv(AcDbDatabase* db) => (short)Db(db).GetSystemVariable("CDYNDISPLAYMODE");
    public static Acad.ErrorStatus yu(AcDbDatabase* db, short value) => Set(db, "CDYNDISPLAYMODE", value);
    public static bool yt(AcDbDatabase* db) => (short)Db(db).GetSystemVariable("GEOMARKERVISIBILITY") != 0;
    public static Acad.ErrorStatus ys(AcDbDatabase* db, bool value) => Set(db, "GEOMARKERVISIBILITY", (short)(value ? 1 : 0));
    public static double yr(AcDbDatabase* db) => (double)Db(db).GetSystemVariable("MLEADERSCALE");
    public static Acad.ErrorStatus yq(AcDbDatabase* db, double value) => Set(db, "MLEADERSCALE", value);
    public static short yp(AcDbDatabase* db) => (short)Db(db).GetSystemVariable("PREVIEWTYPE");
    public static Acad.ErrorStatus yo(AcDbDatabase* db, short value) => Set(db, "PREVIEWTYPE", value);

    /// <summary>A class iterator over no native classes.</summary>
    public static AcDbClassIterator* xx() => (AcDbClassIterator*)Marshal.AllocHGlobal(1);
    public static void xy(AcDbClassIterator* iter) => Marshal.FreeHGlobal((IntPtr)iter);

    public static bool xp(AcDbDimAssoc* p, int flag) => (State(p).Flags & flag) != 0;
    public static int xp(AcDbDimAssoc* p) => State(p).Flags;
    public static Acad.ErrorStatus xo(AcDbDimAssoc* p, int flag, bool value)
    {
        State(p).Flags = value ? State(p).Flags | flag : State(p).Flags & ~flag;
        return Acad.ErrorStatus.eOk;
    }
    public static Acad.ErrorStatus xo(AcDbDimAssoc* p, int flags)
    {
        State(p).Flags = flags;
        return Acad.ErrorStatus.eOk;
    }
    public static AcDbDimAssoc.RotatedDimType xn(AcDbDimAssoc* p) => State(p).RotatedType;
    public static Acad.ErrorStatus xm(AcDbDimAssoc* p, AcDbDimAssoc.RotatedDimType value)
    {
        State(p).RotatedType = value;
        return Acad.ErrorStatus.eOk;
    }
    public static Acad.ErrorStatus xl(AcDbDimAssoc* p) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xk(AcDbDimAssoc* p, bool isAdd) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xj(AcDbDimAssoc* p, int ptType)
    {
        State(p).Flags &= ~(1 << ptType);
        return Acad.ErrorStatus.eOk;
    }
    public static Acad.ErrorStatus xi(AcDbDimAssoc* p, bool update, bool skipReactors) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xh(AcDbDimAssoc* p, bool force)
    {
        State(p).Flags = 0;
        return Acad.ErrorStatus.eOk;
    }
    public static bool xg(AcDbDimAssoc* p) => State(p).TransSpatial;
    public static Acad.ErrorStatus xf(AcDbDimAssoc* p, bool value)
    {
        State(p).TransSpatial = value;
        return Acad.ErrorStatus.eOk;
    }
    public static Acad.ErrorStatus xe(AcDbDimAssoc* p) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xd(AcDbDimAssoc* p, bool addAll) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xc(AcDbDimAssoc* p) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus xb(AcDbDimAssoc* p) => Acad.ErrorStatus.eOk;
    public static bool xa(AcDbDimAssoc* p) => false;
    public static bool wx(AcDbDimAssoc* p) => false;
    public static Acad.ErrorStatus ww(AcDbDimAssoc* p, NativeBlock24A* ids) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus wv(AcDbDimAssoc* p, NativeBlock24A* ids) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus wu(AcDbDimAssoc* p) => Acad.ErrorStatus.eOk;
    public static Acad.ErrorStatus wt(AcDbDimAssoc* p, bool wasInMirror) => Acad.ErrorStatus.eOk;
}
