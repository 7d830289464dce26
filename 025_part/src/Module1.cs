/*
 * Holds a module's native imports, a set of fixed-result data-link adapter callbacks, path and
 * buffer helpers, and the load and unload bookkeeping of a mixed managed/native module. Every
 * static field is marked FixedAddressValueType, so its address does not move and native code can
 * hold it. Loading (gh) stores a failure message in a GCHandle slot and increments ck before
 * calling fz. Any failure is rethrown as a module-load exception carrying the latest message.
 * Unloading (gd, ge) decrements ck, runs the app-exit callback and calls gc when the count reaches
 * zero. A counted lock object (gs/gt, gu/gv) and encoded at-exit lists of 32 entries are built on
 * the same shared state.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using ATL;

internal unsafe partial class Module1
{
    /// <summary>
    /// Once-flag for unload: gd swaps it from 0 to 1 with Interlocked.Exchange, so only the first
    /// caller that finds 0 runs the shutdown steps; fn puts it back to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int cc;

    [FixedAddressValueType]
    internal static b.Progress ce;

    [FixedAddressValueType]
    internal static b.Progress cg;

    /// <summary>
    /// Gate for gd: while this is 0, gd does nothing at all. fm resets it to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int cl;

    [FixedAddressValueType]
    internal static bool cn;

    [FixedAddressValueType]
    internal static b.Progress co;

    [FixedAddressValueType]
    internal static b.Progress cq;

    /// <summary>
    /// End of the app-domain exit list; _initatexit_app_domain sets it equal to the begin pointer,
    /// which is how an empty list looks.
    /// </summary>
    [FixedAddressValueType]
    internal static delegate*<void>* __onexitend_app_domain;

    /// <summary>
    /// Raw GCHandle value; gm turns it back into a GCHandle and returns null while it is null, and
    /// gn clears it before calling go.
    /// </summary>
    [FixedAddressValueType]
    internal static void* de;

    /// <summary>
    /// Nesting count for the shared lock object: gs raises it, gt lowers it, and gt calls gq when
    /// it reaches 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int df;

    /// <summary>
    /// Capacity of the app-domain exit list in entries: 32 entries of 8 bytes fill the 256 bytes
    /// allocated.
    /// </summary>
    [FixedAddressValueType]
    internal static ulong __exit_list_size_app_domain;

    /// <summary>
    /// Start of the app-domain exit list, stored in the form returned by EncodePointer.
    /// </summary>
    [FixedAddressValueType]
    internal static delegate*<void>* __onexitbegin_app_domain;

    /// <summary>
    /// Reverses EncodePointer, giving back the raw pointer for a value stored in encoded form.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void* DecodePointer(void* _Ptr);

    /// <summary>
    /// Used by the two _initatexit methods so the exit-list pointers are never kept as raw
    /// addresses.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SuppressUnmanagedCodeSecurity]
    [SecurityCritical]
    public static extern void* EncodePointer(void* _Ptr);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int hc(l* p0, uint p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AFX_MODULE_STATE* AfxGetModuleState();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void hd(m* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AcRxClass* he();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AcRxClass* hf();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void* acrxRegisterService(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool acrxServiceIsRegistered(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern char* hg(m* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int AfxMessageBox(char* p0, uint p1, uint p2);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern HINSTANCE__* GetModuleHandleW(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AcRxDictionary* acrxSysRegistry();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AcRxClass* hi();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern HINSTANCE__* hj(char* p0, int p1, long p2);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool hk(HINSTANCE__** p0, int p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void hl(l* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern l* hm(l* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool hn(AcRxClass* p0, AcRxClass* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int ho(l* p0, char* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool hp(m* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void hq(m* p0, int p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern Acad.ErrorStatus hr(AcDbDatabase* p0, char** p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AcDbDatabase* hs(AcDbObject* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern char* ht(AcDbDataLink* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern l* hm(l* p0, char* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void hu(AdHostMenuItem* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern AdHostMenuItem* hv(AdHostMenuItem* p0, uint p1, char* p2, [MarshalAs(UnmanagedType.U1)] bool p3, [MarshalAs(UnmanagedType.U1)] bool p4, uint p5, void* p6);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool hw(CAcLnUiDataLinkManager* p0, CAcLnUiDataAdapter* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool hx(CAcLnUiDataLinkManager* p0, CAcLnUiDataAdapter* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern CAcLnUiDataLinkManager* AcLnUiGetDataLinkManager();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void delete(void* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern l* hy(l* p0, l* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int hz(m* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern char* ia(m* p0, int p1);

    /// <summary>
    /// Handles overlapping source and destination, which is why eu uses it for the same-buffer copy
    /// in eo.
    /// </summary>
    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void* memmove(void* p0, void* p1, ulong p2);

    /// <summary>
    /// Returns the address of the calling thread's errno; eu writes EINVAL (22) or ERANGE (34)
    /// through it.
    /// </summary>
    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int* _errno();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void _invalid_parameter_noinfo();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern l* hy(l* p0, char* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void ib(CAcLnUiDataAdapter* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern CAcLnUiDataAdapter* ic(CAcLnUiDataAdapter* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void* @new(ulong p0);

    /// <summary>
    /// Shell path API: removes the last path component in place and returns nonzero when something
    /// was removed.
    /// </summary>
    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int PathRemoveFileSpecW(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int PathIsRelativeW(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern char* PathFindExtensionW(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int PathFileExistsW(char* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int PathCanonicalizeW(char* p0, char* p1);

    /// <summary>
    /// Shell path API: joins p1 onto p0 in place, adding a backslash between them when one is
    /// needed.
    /// </summary>
    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int PathAppendW(char* p0, char* p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void id(void* p0, ulong p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void delete(void* p0, ulong p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern int ie(_RTL_CRITICAL_SECTION* p0, uint p1, uint p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern CAtlComModule* ig(CAtlComModule* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void ih(CAtlComModule* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void ii(CAtlComModule* p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern l* hm(l* p0, l* p1);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void free(void* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void* _getFiberPtrId();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void _cexit();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void Sleep(uint p0);

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void abort();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    internal static extern void __security_init_cookie();

    [DllImport("?", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    /// <summary>
    /// Returns whatever EditDataExtraction reports; U1 marshals the result to native callers as a
    /// one-byte bool.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool dj()
    {
        return Autodesk.AutoCAD.DataExtractionWizard.Commands.EditDataExtraction();
    }

    /// <summary>
    /// Adapter callback that returns 1 whatever the adapter, database or dialog mode.
    /// </summary>
    internal static int dw(AcDxUiDataAdapter* p, AcDbDatabase* pDb, CAcLnUiDataLinkManager.DialogMode nMode)
    {
        return 1;
    }

    /// <summary>
    /// Returns 1 whatever nRet holds.
    /// </summary>
    internal static int dx(AcDxUiDataAdapter* p, int nRet)
    {
        return 1;
    }

    /// <summary>
    /// Returns 1 without reading the link or filling pDetails.
    /// </summary>
    internal static int dy(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink, ACLNUI_DATALINK_DETAILS* pDetails)
    {
        return 1;
    }

    /// <summary>
    /// Returns 0 for every data link.
    /// </summary>
    internal static int dz(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink)
    {
        return 0;
    }

    /// <summary>
    /// Returns no preview object; callers get null for every link.
    /// </summary>
    internal static CAcLnUiDataLinkPreview* ea(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink)
    {
        return null;
    }

    /// <summary>
    /// Passes p on to hl, reinterpreted as an l*.
    /// </summary>
    internal static void ec(o* p)
    {
        hl((l*)p);
    }

    /// <summary>
    /// Returns 1 for every command id.
    /// </summary>
    internal static int ed(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink, uint nCmdId)
    {
        return 1;
    }

    /// <summary>
    /// Returns 0 for every data link.
    /// </summary>
    internal static int ef(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink)
    {
        return 0;
    }

    /// <summary>
    /// Returns 0 for every data link.
    /// </summary>
    internal static int eg(AcDxUiDataAdapter* p, AcDbDataLink* pDataLink)
    {
        return 0;
    }

    /// <summary>
    /// Gets p's character buffer at its current length (hz) through ia, strips the last component
    /// in place, then calls hq with -1 before returning the strip result. For example,
    /// C:\dir\file.txt becomes C:\dir and the result is nonzero; a bare root yields 0.
    /// </summary>
    internal static int eh(o* p)
    {
        int result = PathRemoveFileSpecW(ia((m*)p, hz((m*)p)));
        hq((m*)p, -1);
        return result;
    }

    /// <summary>
    /// Asks ia for a buffer of at least 260 characters, since PathAppendW writes up to that size.
    /// It appends pszMore, then calls hq with -1. For example, C:\dir plus file.txt gives
    /// C:\dir\file.txt.
    /// </summary>
    internal static int ej(o* p, char* pszMore)
    {
        int result = PathAppendW(ia((m*)p, 260), pszMore);
        hq((m*)p, -1);
        return result;
    }

    /// <summary>
    /// Copies nCount pointer entries of 8 bytes each into pDest, whose capacity is nBufLen entries.
    /// For example, nBufLen 4 and nCount 3 give a 32-byte capacity and 24 bytes copied. A count of
    /// zero or less copies nothing. bSameBuffer selects eu, whose memmove tolerates overlap,
    /// instead of ev.
    /// </summary>
    internal static void eo(ACLNUI_ADAPTER_INFO** pDest, int nBufLen, ACLNUI_ADAPTER_INFO** pSource, int nCount, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        if (nCount > 0)
        {
            if (bSameBuffer)
            {
                eu((void*)pDest, (ulong)nBufLen * 8uL, (void*)pSource, (ulong)nCount * 8uL);
            }
            else
            {
                ev((void*)pDest, (ulong)nBufLen * 8uL, (void*)pSource, (ulong)nCount * 8uL);
            }
        }
    }

    /// <summary>
    /// Empty body; p and dc are not read.
    /// </summary>
    internal static void eq(CObject* p, CDumpContext* dc)
    {
    }

    /// <summary>
    /// Empty body; p is not read.
    /// </summary>
    internal static void er(CObject* p)
    {
    }

    /// <summary>
    /// Empty body; p and ar are not read.
    /// </summary>
    internal static void es(CObject* p, CArchive* ar)
    {
    }

    /// <summary>
    /// Frees p through the single-argument delete.
    /// </summary>
    internal static void et(void* p)
    {
        delete(p);
    }

    /// <summary>
    /// Bounds-checked copy returning 0 or an errno code. A zero source size returns 0 before the
    /// pointers are checked, so null pointers pass in that case. Each failure sets errno, calls
    /// _invalid_parameter_noinfo and returns the code.
    /// </summary>
    internal static int eu(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
    {
        if (_SourceSize == 0)
        {
            return 0;
        }
        if (_Destination == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_Source == null)
        {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        // Capacity check: a 16-byte destination with a 24-byte source returns 34 and copies
        // nothing.
        if (_DestinationSize < _SourceSize)
        {
            *_errno() = 34;
            _invalid_parameter_noinfo();
            return 34;
        }
        memmove(_Destination, _Source, _SourceSize);
        return 0;
    }

    /// <summary>
    /// Placement-form delete: its body is empty and releases no memory.
    /// </summary>
    internal static void delete(void* A_0, void* A_1, c.__clr_placement_new_t A_2)
    {
    }

    /// <summary>
    /// Registers ez on the managed at-exit list through _atexit_m.
    /// </summary>
    internal static void ey()
    {
        _atexit_m(&ez);
    }

    /// <summary>
    /// Always throws, carrying both the first failure and the one raised while cleaning up after
    /// it.
    /// </summary>
    internal static void fa(Exception innerException, Exception nestedException)
    {
        throw new b.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    /// <summary>
    /// Always throws a module-load exception with this message.
    /// </summary>
    internal static void fb(string errorMessage)
    {
        throw new b.ModuleLoadException(errorMessage);
    }

    /// <summary>
    /// Always throws; innerException becomes the cause of the module-load exception.
    /// </summary>
    internal static void fb(string errorMessage, Exception innerException)
    {
        throw new b.ModuleLoadException(errorMessage, innerException);
    }

    /// <summary>
    /// Adds handler to the module uninitializer's handler list; fy uses this to hook gd.
    /// </summary>
    internal static void fc(EventHandler handler)
    {
        b.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// Reports false when __scrt_native_dllmain_reason is 0 or 1 and true for any other value.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code()
    {
        uint num = __scrt_native_dllmain_reason;
        if (num == 0 || num == 1)
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Returns 0 regardless of cookie; the KeepAlive call on a boxed constant has no effect on
    /// program state.
    /// </summary>
    [SecuritySafeCritical]
    internal unsafe static int fg(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when fh() holds and cj is clear, or when fi() holds, cp is clear and the native startup
    /// state is still uninitialized.
    /// </summary>
    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool fj()
    {
        return ((fh() && !cj) || (fi() && !cp && __scrt_current_native_startup_state == __scrt_native_startup_state.__scrt_native_startup_uninitialized)) ? true : false;
    }

    /// <summary>
    /// Returns the current value of ch.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool fk()
    {
        return ch;
    }

    /// <summary>
    /// Clears the unload gate, so gd ignores later calls until cl is set again.
    /// </summary>
    internal static void fm()
    {
        cl = 0;
    }

    /// <summary>
    /// Clears the once-flag, so a later gd may run the shutdown steps again.
    /// </summary>
    internal static void fn()
    {
        cc = 0;
    }

    internal static void fo()
    {
        cn = false;
    }

    internal static void fp()
    {
        co = (b.Progress)0;
    }

    internal static void fq()
    {
        ce = (b.Progress)0;
    }

    internal static void fr()
    {
        cq = (b.Progress)0;
    }

    internal static void fs()
    {
        cg = (b.Progress)0;
    }

    /// <summary>
    /// Sets the failure message before calling fl, so any error that gi reports afterwards names
    /// the default-appdomain step.
    /// </summary>
    [SecuritySafeCritical]
    internal static void fu(b.LanguageSupport* P_0)
    {
        gj((y*)P_0, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        fl();
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void fy(b.LanguageSupport* P_0)
    {
        gj((y*)P_0, "The C++ module failed to load during registration for the unload events.\n");
        fc(new EventHandler(gd));
    }

    [SecurityCritical]
    internal static void ga()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Runs the exit callback and clears cj. When cm is set, it calls the CRT _cexit before putting
    /// the native startup state back to uninitialized and clearing cm. Clears cp in every case and
    /// always returns 0.
    /// </summary>
    [SecurityCritical]
    internal unsafe static int gb(void* cookie)
    {
        _exit_callback();
        cj = false;
        if (cm)
        {
            _cexit();
            __scrt_current_native_startup_state = __scrt_native_startup_state.__scrt_native_startup_uninitialized;
            cm = false;
        }
        cp = false;
        return 0;
    }

    /// <summary>
    /// Runs only when cl is nonzero and this caller is the first to move cc from 0 to 1. The
    /// decrement result is taken before ga runs, so gc is called only by the caller that brought ck
    /// to zero.
    /// </summary>
    [SecurityCritical]
    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void gd(object A_0, EventArgs A_1)
    {
        if (cl != 0 && Interlocked.Exchange(ref cc, 1) == 0)
        {
            bool flag = Interlocked.Decrement(ref ck) == 0;
            ga();
            if (flag)
            {
                gc();
            }
        }
    }

    /// <summary>
    /// Undoes gh's increment of ck and runs the same exit steps as gd, but without the once-flag.
    /// Any failure here is rethrown by fa together with innerException; a non-Exception throw
    /// passes null as the nested error.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal unsafe static void ge(b.LanguageSupport* P_0, Exception innerException)
    {
        try
        {
            bool flag = Interlocked.Decrement(ref ck) == 0;
            ga();
            if (flag)
            {
                gc();
            }
        }
        catch (Exception nestedException)
        {
            fa(innerException, nestedException);
        }
        catch
        {
            fa(innerException, null);
        }
    }

    /// <summary>
    /// Fills P_0's handle slot through gl and returns the same pointer, so it can be used inline.
    /// </summary>
    [SecurityCritical]
    internal unsafe static b.LanguageSupport* gf(b.LanguageSupport* P_0)
    {
        gl((y*)P_0);
        return P_0;
    }

    /// <summary>
    /// Frees P_0's handle slot; gi and gj must not be called on it afterwards.
    /// </summary>
    [SecurityCritical]
    internal unsafe static void gg(b.LanguageSupport* P_0)
    {
        gk((y*)P_0);
    }

    /// <summary>
    /// Load sequence: sets a generic failure message, raises ck, then calls fz. The increment and
    /// flag=true sit in a finally inside a constrained region, so they cannot be split by a thread
    /// abort. The catch blocks therefore undo the increment only when it happened.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static void gh(b.LanguageSupport* P_0)
    {
        bool flag = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            gj((y*)P_0, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref ck);
                flag = true;
            }
            fz(P_0);
        }
        catch (Exception nestedException)
        {
            if (flag)
            {
                ge(P_0, nestedException);
            }
            // Reached only if ge did not throw; rethrows with the latest message stored in P_0,
            // which fu or fy may have replaced.
            fb(gi((y*)P_0), nestedException);
        }
        catch
        {
            if (flag)
            {
                ge(P_0, null);
            }
            fb(gi((y*)P_0), null);
        }
    }

    /// <summary>
    /// The first 8 bytes at P_0 hold a GCHandle value; this returns its target as a string.
    /// Converting a zero value throws, so gl must have filled the slot.
    /// </summary>
    [SecuritySafeCritical]
    internal unsafe static string gi(y* P_0)
    {
        IntPtr value = new IntPtr(*(long*)P_0);
        GCHandle gCHandle = (GCHandle)value;
        return (string)gCHandle.Target;
    }

    /// <summary>
    /// Replaces the handle's target string in place; the handle value stored at P_0 stays the same.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static y* gj(y* P_0, string value)
    {
        IntPtr value2 = new IntPtr(*(long*)P_0);
        GCHandle gCHandle = (GCHandle)value2;
        gCHandle.Target = value;
        return P_0;
    }

    /// <summary>
    /// Frees the handle, then zeroes the slot so a freed handle value is not read again.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static void gk(y* P_0)
    {
        IntPtr value = new IntPtr(*(long*)P_0);
        GCHandle gCHandle = (GCHandle)value;
        gCHandle.Free();
        *(long*)P_0 = 0L;
    }

    /// <summary>
    /// Allocates a normal handle with a null target and writes it into the slot, overwriting any
    /// earlier value without freeing it.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal unsafe static y* gl(y* P_0)
    {
        IntPtr num = (IntPtr)GCHandle.Alloc(null);
        *(long*)P_0 = num.ToInt64();
        return P_0;
    }

    /// <summary>
    /// Returns the boxed GCHandle rebuilt from de, or null when de is null; the ValueType return
    /// type is what allows null.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static ValueType gm()
    {
        if (de != null)
        {
            IntPtr value = new IntPtr(de);
            return GCHandle.FromIntPtr(value);
        }
        return null;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static void gn(object value)
    {
        de = null;
        go(value);
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool gr()
    {
        return (gp() != null) ? true : false;
    }

    /// <summary>
    /// Counted acquire: when gr reports no lock object, it creates one through gn and restarts df
    /// at 0. Each call then adds 1, so the first call leaves df at 1.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void gs()
    {
        if (!gr())
        {
            gn(new object());
            df = 0;
        }
        df++;
    }

    /// <summary>
    /// Counted release: gq runs only on the call that brings df to exactly 0. More releases than
    /// acquires drive df negative without calling gq.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void gt()
    {
        df--;
        if (df == 0)
        {
            gq();
        }
    }

    /// <summary>
    /// Monitor.Enter throws ArgumentNullException if gp() returns null; gw checks gr first for that
    /// reason.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void gu()
    {
        Monitor.Enter(gp());
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void gv()
    {
        Monitor.Exit(gp());
    }

    /// <summary>
    /// Enters the lock only when the object exists and returns whether it did; callers should pair
    /// a true result with gx.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool gw()
    {
        bool result = false;
        if (gr())
        {
            gu();
            result = true;
        }
        return result;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool gx()
    {
        bool result = false;
        if (gr())
        {
            gv();
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Acquires a counted reference through gs and reports whether the lock object now exists.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool gy()
    {
        gs();
        return gr();
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void gz()
    {
        gt();
    }

    /// <summary>
    /// Allocates 256 bytes, room for 32 function pointers of 8 bytes each. It stores the start in
    /// encoded form and sets dg equal to db so the list begins empty, with dd as capacity 32.
    /// Returns 1 on that path and 0 when gy reports false.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static int _initatexit_m()
    {
        bool flag = true;
        int result = 0;
        if (gy() == flag)
        {
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            db = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            dg = db;
            dd = 32uL;
            result = 1;
        }
        return result;
    }

    /// <summary>
    /// Same setup as _initatexit_m for the app-domain list, except it returns 1 even when gy
    /// reports false and nothing was allocated.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal unsafe static int _initatexit_app_domain()
    {
        bool flag = true;
        if (gy() == flag)
        {
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32uL;
        }
        return 1;
    }

    /// <summary>
    /// Handle of the module that defines b.ThisModule; hb resolves metadata tokens against it.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle ha()
    {
        return typeof(b.ThisModule).Module.ModuleHandle;
    }

    /// <summary>
    /// Treats the pointer value as a method metadata token, keeps its low 32 bits, resolves it in
    /// this module and returns the method's native entry point as a function pointer.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal unsafe static delegate*<void*> hb(delegate*<void*> methodToken)
    {
        return (delegate*<void*>)(ha().ResolveMethodHandle((int)(nint)methodToken).GetFunctionPointer()).ToPointer();
    }
}
