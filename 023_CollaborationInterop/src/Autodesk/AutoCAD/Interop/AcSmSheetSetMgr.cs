using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Interop
{
    // The sheet set manager's interop types that SheetSets uses beside those of AcSmDatabase.cs, in the
    // same embedded form (only the members called; the others are vtable gaps).

    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("5B8AF8C3-0E51-4B7B-A2B0-6E8D1F0B9E11")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface IAcSmComponent : IAcSmPersist
    {
    }

    [ComImport()]
    [Guid("17162FCB-39F8-4641-BDAC-F585A1108381")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface AcSmDatabase : IAcSmDatabase
    {
    }

    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("97D5E5C1-5B3B-4D2C-8D7E-3E5AE0A2A7B1")]
    [System.Runtime.InteropServices.TypeIdentifier]
    public interface AcSmSheetSetMgr
    {
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        int Register([In, MarshalAs(UnmanagedType.Interface)] IAcSmEvents eventHandler);

        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        void Unregister([In] int cookie);
    }
}
