/*
 * Declares the managed entry points for handing callbacks to a native library. Each of the 151
 * static extern register functions passes one SWIGObjectFactoryDelegate to a native export of the
 * same name. Alongside them sit 151 private static fields of that delegate type, one per register
 * stem. Native code receives only a function pointer, so a handed-over delegate stays callable
 * only while managed code still references it, and these fields are long-lived references of the
 * matching type. No method here has a body: every call goes through the interop marshaler into
 * native code, and the library is loaded on the first such call.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {
internal partial class PDFLPINVOKE {
  public partial class SWIGObjectFactory {
    /// <summary>
    /// Marked ThreadStatic, so each thread has its own independent slot, and every thread starts
    /// with null because there is no initializer. It is typed object, so any reader must cast. A
    /// value stored before an await may not be visible after it, because the continuation can
    /// resume on a different thread that has its own slot.
    /// </summary>
    [ThreadStatic] static object pendingObject;

    /// <summary>
    /// Static, not thread-static: one slot per process, shared by every thread and null until
    /// assigned. When a delegate is passed to a register function below, native code receives only
    /// a function pointer, which the garbage collector does not trace. That pointer stays valid
    /// only while some managed reference to the delegate survives, and a native call through it
    /// after collection crashes the process. A long-lived field of the matching delegate type, such
    /// as this one, is such a reference.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate BaseInputNozzleObjectFactoryDelegate;
    /// <summary>
    /// Overwriting one of these fields with a new delegate drops this reference to the old one. If
    /// native code was given the old delegate and still holds its pointer, the old delegate becomes
    /// collectable, and the next native call through that pointer lands in freed memory. Register
    /// the replacement before the old delegate loses its last reference.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate BaseOutputNozzleObjectFactoryDelegate;
    /// <summary>
    /// No access modifier is written, so this field, like every field in this list, is private to
    /// SWIGObjectFactory: only code inside this class, including its nested types, can read or set
    /// it.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ActionObjectFactoryDelegate;
    /// <summary>
    /// Assigning a reference is atomic in .NET, so a thread reading any of these fields sees null,
    /// the previous delegate or the new one, never a half-written value. Nothing here adds locking
    /// or volatile semantics, so when a concurrent reader sees a new value is not ordered by these
    /// declarations.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate AnnotationObjectFactoryDelegate;
    /// <summary>
    /// A delegate stored here also keeps alive whatever it references, for as long as the field
    /// holds it: the target object of an instance method, or the closure of a lambda and the
    /// variables it captured.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate AxialShadingPatternObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate BookmarkObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CalGrayColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CalRGBColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CancelProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CircleAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ClipObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ClosePathObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CollectionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CollectionSchemaObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CollectionSchemaFieldObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CollectionSortItemObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ColorObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ColorConvertActionsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ColorConvertParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ColorValueConverterObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ContainerObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ContentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CurveToObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CurveToVObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate CurveToYObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DeviceNColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DocTextFinderObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DocTextFinderMatchObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DocTextFinderQuadInfoObjectFactoryDelegate;
    /// <summary>
    /// None of these fields has an initializer, so initializing the type allocates no delegates,
    /// and each field stays null until code assigns it.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DocumentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DrawParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ElementObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate EncodingInfoObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ExponentialFunctionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ExtendedGraphicStateObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FileAttachmentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FileSpecificationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FlattenTransparencyParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FontObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FormObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FreeTextAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FunctionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate GoToActionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate GraphicStateObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate GroupObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate HighlightAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ICCBasedColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ImageObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ImageCollectionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ImageDataObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ImageSaveParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate IndexedColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate InkObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate InkAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LabColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LanguageSettingObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LaunchActionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LibraryObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LineAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LineToObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LinkAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate LogParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate MatrixObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate MoveToObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate NameTreeObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate NamedColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate NamedFunctionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate NumberTreeObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OCREngineObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OCRParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentConfigObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentContextObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentGroupObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentMembershipDictObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentOrderArrayObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentOrderLeafObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OptionalContentOrderNodeObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFAConvertParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFArrayObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFBooleanObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFDictObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFIntegerObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFNameObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFObjectObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFObjectEnumProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFOptimizerObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFRealObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFStreamObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFStringObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PDFXConvertParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PageObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PageImageParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PageLabelObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PaperSourceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PathObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PatternObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PointObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PolyLineAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PolygonAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PostScriptObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PostScriptCalculatorFunctionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PrintCancelProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PrintParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PrintProgressProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PrintUserParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ProgressMonitorObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate QRColorObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate QREncodeParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate QuadObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RectObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RectSegmentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RedactionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RemoteDestinationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RemoteGoToActionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RenderProgressProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ReportProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate RolledBackDocumentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SegmentObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SeparationColorSpaceObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SeparationParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SeparationPlateObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ShadingObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ShadingPatternObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SignDocObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate SquareAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate StructElementObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate StructTreeRootObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate StyleObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate StyleTransitionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate TextObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate TextMarkupAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate TextRunObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate TextStateObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate URIActionObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate UnderlineAnnotationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate ViewDestinationObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WatermarkParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WatermarkTextParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WebConvertInfoObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WebToPDFConvertParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WordObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WordFinderObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WordProcObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate XPSConvertParamsObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate FormsExtensionVersionRecObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate JavaStreamFileObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate OutputNozzleObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate DocTextFinderConfigObjectFactoryDelegate;
    static SWIGObjectFactory.SWIGObjectFactoryDelegate PageRangeObjectFactoryDelegate;
    /// <summary>
    /// This is the last field of the list. Each of the 151 fields has a register function below
    /// with the same stem in its name, and the two lists run in the same order. The link between a
    /// field and its function exists only in the names, so nothing in the code checks that the
    /// delegate stored in one field is the one passed to the matching function.
    /// </summary>
    static SWIGObjectFactory.SWIGObjectFactoryDelegate WordFinderConfigObjectFactoryDelegate;

    /// <summary>
    /// Every import here names the same native library, without a file extension, so the runtime
    /// probes platform-specific file names for it. The library is loaded once per process, on the
    /// first call to any of these imports, and that handle then serves all of them. Merely
    /// referencing the class loads nothing.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterBaseInputNozzleObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterBaseInputNozzleObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// EntryPoint is the exported symbol the runtime looks up, and here each one repeats its method
    /// name. The C# method can be renamed without affecting binding. The EntryPoint string,
    /// however, must match the native export exactly, case included; a mismatch compiles fine and
    /// only surfaces when that method is first called.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterBaseOutputNozzleObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterBaseOutputNozzleObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Binding is resolved per method on its first call, so a native library that lacks one export
    /// still serves every other import. Only a call to the missing one throws
    /// EntryPointNotFoundException.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterActionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterActionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// If the library file cannot be found or loaded, the first call to any import throws
    /// DllNotFoundException. A library built for a different processor architecture than the
    /// running process fails with BadImageFormatException instead. Neither failure appears at
    /// startup, only at the first register call.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Where the library is looked for can be redirected for this whole assembly with
    /// NativeLibrary.SetDllImportResolver. The resolver must be set before the first call to any of
    /// these imports, because a library that has already been resolved is not looked up again.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterAxialShadingPatternObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterAxialShadingPatternObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// No CallingConvention is given, so the default Winapi applies: stdcall on 32-bit Windows and
    /// the platform's standard convention elsewhere. The native export must use the same
    /// convention, or the stack is left unbalanced on 32-bit Windows when the call returns.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterBookmarkObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterBookmarkObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The delegate argument is marshaled as a native function pointer backed by a
    /// runtime-generated thunk. The delegate object itself does not need pinning: the thunk address
    /// stays fixed even if the garbage collector moves the delegate, as long as the delegate stays
    /// reachable.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCalGrayColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCalGrayColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Arguments are kept alive for the duration of the call, so the delegate cannot be collected
    /// while this function runs. A GC.KeepAlive after it returns only extends that to the rest of
    /// the calling method. Any callback that native code makes later needs a reference that
    /// outlives the caller, such as a static field.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCalRGBColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCalRGBColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// A null delegate is marshaled as a null function pointer. Nothing in this declaration rejects
    /// it, so the native export receives a null pointer.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCancelProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCancelProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The return type is void, so the caller gets no status to check. SetLastError is not set on
    /// these imports, so Marshal.GetLastWin32Error after one of these calls does not report an
    /// error from this call.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCircleAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCircleAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Native code may invoke the registered function pointer on any thread, including threads the
    /// runtime did not create. The runtime attaches such a thread on entry, and the managed
    /// delegate then runs on it with that thread's own thread-static values.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterClipObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterClipObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Because pendingObject is thread-static, a delegate called back on a thread other than the
    /// one that stored a value there reads its own thread's slot, not the stored value. On a thread
    /// that never stored anything, that slot is null.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterClosePathObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterClosePathObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// An exception escaping the delegate while native code is calling it is not reliably carried
    /// back through native frames, and on several platforms it ends the process. A registered
    /// delegate has to handle its own exceptions before returning to native code.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCollectionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCollectionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The callback runs synchronously on the native caller's stack, and native code waits until
    /// the delegate returns. The delegate may itself call other imports from this class during that
    /// time; such nested calls re-enter the native library while its outer call is still in
    /// progress.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCollectionSchemaObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCollectionSchemaObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// If a combined (multicast) delegate is registered, every target in its invocation list runs
    /// on each native call, in order. Native code receives only the return value of the last
    /// target.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCollectionSchemaFieldObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCollectionSchemaFieldObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCollectionSortItemObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCollectionSortItemObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterColorObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterColorObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterColorConvertActionsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterColorConvertActionsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterColorConvertParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterColorConvertParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// SWIGObjectFactory is public but nested in the internal PDFLPINVOKE, so these imports and
    /// their delegate type are reachable only from inside this assembly.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterColorValueConverterObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterColorValueConverterObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterContainerObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterContainerObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterContentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterContentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCurveToObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCurveToObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCurveToVObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCurveToVObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Marshal.Prelink can be called on any of these methods to perform its binding without
    /// invoking it. That moves a missing library or export failure to a point the caller chooses
    /// instead of the first real registration.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterCurveToYObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterCurveToYObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDeviceNColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDeviceNColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDocTextFinderObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDocTextFinderObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDocTextFinderMatchObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDocTextFinderMatchObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDocTextFinderQuadInfoObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDocTextFinderQuadInfoObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The attribute is written with global:: and its full namespace, so it still resolves to the
    /// runtime's DllImportAttribute even if a namespace or type named System is declared inside
    /// this namespace. The using directive for System.Runtime.InteropServices is therefore not what
    /// these attributes rely on.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDocumentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDocumentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDrawParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDrawParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterElementObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterElementObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterEncodingInfoObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterEncodingInfoObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterExponentialFunctionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterExponentialFunctionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterExtendedGraphicStateObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterExtendedGraphicStateObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Two separate delegate instances wrapping the same method each get their own thunk and their
    /// own lifetime. Keeping one of them referenced does not keep a pointer made from the other
    /// valid.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFileAttachmentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFileAttachmentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFileSpecificationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFileSpecificationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFlattenTransparencyParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFlattenTransparencyParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// An extern method has no managed body, so no managed check runs on the argument. It is
    /// marshaled and passed on exactly as given.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFontObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFontObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFormObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFormObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFreeTextAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFreeTextAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFunctionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFunctionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterGoToActionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterGoToActionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterGraphicStateObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterGraphicStateObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterGroupObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterGroupObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterHighlightAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterHighlightAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterICCBasedColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterICCBasedColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Any code path, a test included, that reaches one of these register calls needs the native
    /// library loadable in that environment.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterImageObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterImageObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterImageCollectionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterImageCollectionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterImageDataObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterImageDataObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterImageSaveParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterImageSaveParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterIndexedColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterIndexedColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterInkObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterInkObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterInkAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterInkAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLabColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLabColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLanguageSettingObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLanguageSettingObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLaunchActionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLaunchActionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Nothing in these declarations enforces an order among the registrations or requires all of
    /// them to be made. Each register function is an independent native call.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLibraryObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLibraryObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLineAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLineAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLineToObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLineToObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLinkAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLinkAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLogParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterLogParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterMatrixObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterMatrixObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterMoveToObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterMoveToObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterNameTreeObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterNameTreeObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterNamedColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterNamedColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterNamedFunctionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterNamedFunctionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterNumberTreeObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterNumberTreeObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// On pooled threads, a value left in pendingObject persists after the work item that set it
    /// ends. The next work item scheduled on the same thread reads it unless it has been cleared.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOCREngineObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOCREngineObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOCRParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOCRParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentConfigObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentConfigObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentContextObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentContextObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentGroupObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentGroupObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentMembershipDictObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentMembershipDictObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentOrderArrayObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentOrderArrayObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentOrderLeafObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentOrderLeafObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOptionalContentOrderNodeObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOptionalContentOrderNodeObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFAConvertParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFAConvertParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// On Linux and macOS, the runtime also tries the library name with a lib prefix and a .so or
    /// .dylib suffix. File names there are case-sensitive, so the deployed file must match the
    /// name's exact spelling in one of those forms.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFArrayObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFArrayObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFBooleanObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFBooleanObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFDictObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFDictObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFIntegerObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFIntegerObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFNameObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFNameObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFObjectObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFObjectObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFObjectEnumProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFObjectEnumProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFOptimizerObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFOptimizerObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFRealObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFRealObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFStreamObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFStreamObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFStringObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFStringObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPDFXConvertParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPDFXConvertParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The first call to each import also generates its marshaling stub, a one-time cost per
    /// method; later calls reuse that stub.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPageObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPageObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPageImageParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPageImageParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPageLabelObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPageLabelObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPaperSourceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPaperSourceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPathObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPathObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPatternObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPatternObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// If this assembly is loaded into a collectible AssemblyLoadContext and that context unloads,
    /// the thunks behind any registered delegates go with it. Native code must not call them after
    /// unloading.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPointObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPointObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPolyLineAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPolyLineAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPolygonAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPolygonAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPostScriptObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPostScriptObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPostScriptCalculatorFunctionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPostScriptCalculatorFunctionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPrintCancelProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPrintCancelProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Native code sees arguments only by position, so the parameter name objectFactoryDelegate has
    /// no effect on binding and can be renamed. Changing the parameter's type or adding parameters
    /// changes what is passed, and the native signature must match.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPrintParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPrintParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPrintProgressProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPrintProgressProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPrintUserParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPrintUserParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterProgressMonitorObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterProgressMonitorObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterQRColorObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterQRColorObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterQREncodeParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterQREncodeParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterQuadObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterQuadObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRectObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRectObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRectSegmentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRectSegmentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRedactionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRedactionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRemoteDestinationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRemoteDestinationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRemoteGoToActionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRemoteGoToActionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// The library name is a literal repeated in every attribute. Pointing these imports at a
    /// differently named library means editing each attribute, or mapping the name in a resolver.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRenderProgressProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRenderProgressProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterReportProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterReportProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterRolledBackDocumentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterRolledBackDocumentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSegmentObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSegmentObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSeparationColorSpaceObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSeparationColorSpaceObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSeparationParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSeparationParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSeparationPlateObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSeparationPlateObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterShadingObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterShadingObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterShadingPatternObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterShadingPatternObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Nothing in these declarations serializes calls. Two threads may call the same or different
    /// register functions at the same time, and the managed side passes both calls through
    /// concurrently.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSignDocObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSignDocObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterSquareAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterSquareAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterStructElementObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterStructElementObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterStructTreeRootObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterStructTreeRootObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterStyleObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterStyleObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterStyleTransitionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterStyleTransitionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterTextObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterTextObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterTextMarkupAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterTextMarkupAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterTextRunObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterTextRunObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterTextStateObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterTextStateObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Marshal.GetFunctionPointerForDelegate produces the same kind of pointer as this marshaling
    /// and is bound by the same lifetime rule. Code that obtains a pointer that way for one of
    /// these delegates must keep the delegate referenced too.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterURIActionObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterURIActionObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterUnderlineAnnotationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterUnderlineAnnotationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterViewDestinationObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterViewDestinationObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWatermarkParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWatermarkParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWatermarkTextParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWatermarkTextParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWebConvertInfoObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWebConvertInfoObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWebToPDFConvertParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWebToPDFConvertParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWordObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWordObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// When a delegate is marshaled for native callers, the runtime honors an
    /// UnmanagedFunctionPointer attribute on the delegate type for its calling convention. Without
    /// one, the delegate is called with the platform default convention, which must match what
    /// native code uses when it calls the pointer.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWordFinderObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWordFinderObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWordProcObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWordProcObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterXPSConvertParamsObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterXPSConvertParamsObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterFormsExtensionVersionRecObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterFormsExtensionVersionRecObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterJavaStreamFileObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterJavaStreamFileObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// None of the declarations here takes a registered delegate back. After a register call, the
    /// delegate passed has to be treated as callable for the rest of the process unless another
    /// registration through the same function replaces it.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterOutputNozzleObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterOutputNozzleObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterDocTextFinderConfigObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterDocTextFinderConfigObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterPageRangeObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterPageRangeObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
    /// <summary>
    /// Every register function takes the same delegate type, so the compiler cannot catch a
    /// delegate meant for one stem being passed to another. Only the method name ties a function to
    /// its stem.
    /// </summary>
    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterWordFinderConfigObjectFactoryCallback_PDFL")]
    public static extern void SWIGRegisterWordFinderConfigObjectFactoryCallback_PDFL(SWIGObjectFactory.SWIGObjectFactoryDelegate objectFactoryDelegate);
  }
}
}
