/*
 * Wraps one native print-settings object in a disposable managed class and forwards every property
 * get and set to a matching PDFLPINVOKE entry point, passing the stored native handle. After each
 * native call, the code checks SWIGPendingException and rethrows any error that the native side
 * recorded, so failures appear as managed exceptions on the calling thread. Construction goes
 * through the object factory and then a transfer constructor that takes over the retrieved
 * wrapper's handle and ownership. Disposal, whether explicit or from the finalizer, deletes the
 * native object only when this wrapper owns it, and then zeroes the handle so every later call
 * works on a null pointer.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class PrintParams : IDisposable {
  /// <summary>
  /// Native pointer to the wrapped object, held in a HandleRef so the wrapper stays reachable until
  /// a P/Invoke call that uses it returns. It is zeroed by Dispose, and every accessor passes it
  /// unchanged to the native side.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// True only while this wrapper is responsible for deleting the native object. The transfer
  /// constructor and Dispose clear it so the native delete runs at most once across all wrappers
  /// that shared the pointer.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Wraps an existing native pointer; cMemoryOwn decides whether Dispose will delete it. Passing
  /// false gives a view that never frees the native object.
  /// </summary>
  internal PrintParams(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// Lets other wrappers pass this object to native calls; a null wrapper becomes a zero handle
  /// instead of raising NullReferenceException.
  /// </summary>
  internal static HandleRef getCPtr(PrintParams obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

   /// <summary>
   /// Runs only if Dispose() was never called. It passes false so DisposeChildren, which calls into
   /// native code and may throw, is skipped on the finalizer thread.
   /// </summary>
   ~PrintParams() {
    Dispose(false);
  }

  /// <summary>
  /// Deterministic release; calling it twice is harmless because the second call finds a zero
  /// handle and does nothing.
  /// </summary>
  public void Dispose() {
    Dispose(true);
    // After an explicit Dispose the native object is already gone, so the finalizer would have no
    // work left.
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Shared by Dispose() and the finalizer. Order matters: children are released first, then
  /// ownership is cleared, then the native delete runs, then the handle is zeroed. If
  /// DisposeChildren throws, ownership and handle stay unchanged, so a later call retries the whole
  /// sequence.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    // Serializes concurrent Dispose calls on the same wrapper so two threads cannot both pass the
    // checks and delete twice; property accessors do not take this lock.
    lock(this) {
      // A zero handle means the object was already disposed, was built from a null source, or had
      // its handle moved away.
      if(swigCPtr.Handle != IntPtr.Zero)
      {
        // Non-owning wrappers skip deletion and only drop their handle below.
        if (swigCMemOwn) {
          // Only on explicit disposal, because it calls managed-visible native code that can
          // throw.
          if (disposing) DisposeChildren();
          // Cleared before the delete so that a re-entrant or repeated Dispose cannot free the
          // same native object a second time.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PrintParams(swigCPtr);
        }
        // Zeroed for owners and non-owners alike, so the wrapper no longer refers to native memory
        // after disposal.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The IntPtr argument is not read; it exists so the native constructor call runs first as the
  /// argument expression. The returned wrapper comes from SWIGObjectFactory.Retrieve and is cast to
  /// PrintParams, which throws InvalidCastException if the factory yields another type.
  /// </summary>
  internal static PrintParams ConstructorRetrieve(IntPtr ignored) {
    return (PrintParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Its only use is to select the transfer constructor overload; new InternalConstruct() evaluates
  /// to Signifier, the zero-valued member.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves handle and ownership from rhs into the new wrapper. Afterwards rhs still holds the same
  /// pointer but no longer owns it, so when rhs is finalized its Dispose(false) only zeroes its own
  /// handle and the native object is deleted once, by this wrapper.
  /// </summary>
  internal PrintParams(PrintParams rhs, InternalConstruct signifier) {
      // A null source, for example when the factory returns nothing, yields an empty wrapper whose
      // Dispose does nothing and whose accessors pass a zero handle.
      if (rhs == null) {
        swigCPtr = new HandleRef(null, IntPtr.Zero);
        swigCMemOwn = false;
      } else {
        // The HandleRef is rebuilt with this as its wrapper so that this object, not rhs, is kept
        // alive during native calls.
        swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
        swigCMemOwn = rhs.swigCMemOwn;
        // Make the rhs forget about its C++ pointer.
        rhs.swigCMemOwn = false;
      }
  }
/// <summary>
/// Creates the native object, retrieves the factory-built wrapper for it, and moves that wrapper's
/// handle and ownership into this instance through the transfer constructor.
/// </summary>
public PrintParams() : this(global::Dalrifen.PDFL.PrintParams.ConstructorRetrieve(PDFLPINVOKE.new_PrintParams()), new global::Dalrifen.PDFL.PrintParams.InternalConstruct()) {
	// Checked after the transfer, so when it throws, this instance already owns the handle, and
	// its finalizer will delete the native object.
	if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}

  /// <summary>
  /// Asks the native side to release objects that belong to this one. Dispose(true) calls it just
  /// before the native delete, and it needs a live handle.
  /// </summary>
  private void DisposeChildren() {
	PDFLPINVOKE.PrintParams_DisposeChildren(swigCPtr);
	if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
	
  }

  /// <summary>
  /// Every scalar property below follows the same two-step pattern: call the native getter or
  /// setter with swigCPtr, then rethrow any pending native error. A getter reads the value first
  /// and returns it only if no error is pending.
  /// </summary>
  public bool ShrinkToFit {
    set {
      // The managed bool is marshalled to the native setter; the wrapper keeps no copy, so the
      // native object holds the only state.
      PDFLPINVOKE.PrintParams_ShrinkToFit_set(swigCPtr, value);
      // Without this check, a native failure in the setter would pass unnoticed and appear later
      // as an unrelated exception on another call.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // Value is read before the error check; when an error is pending, the value is discarded and
      // the exception is thrown instead.
      bool ret = PDFLPINVOKE.PrintParams_ShrinkToFit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Same forwarding pattern as ShrinkToFit. Nothing here checks how this value combines with
  /// ShrinkToFit or Scale; any such rule is left to the native side.
  /// </summary>
  public bool ExpandToFit {
    set {
      PDFLPINVOKE.PrintParams_ExpandToFit_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_ExpandToFit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Plain boolean pass-through; setting it has no managed side effects on other properties.
  /// </summary>
  public bool RotateAndCenter {
    set {
      PDFLPINVOKE.PrintParams_RotateAndCenter_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_RotateAndCenter_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Enum-valued properties convert to int on the way in and cast back on the way out. C# does not
  /// validate these casts, so numbers with no named member pass through unchanged in both
  /// directions.
  /// </summary>
  public PrintWhat PrintWhat {
    set {
      // For example, (PrintWhat)42 is sent to the native setter as 42 even when PrintWhat declares
      // no member with that value.
      PDFLPINVOKE.PrintParams_PrintWhat_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // If the native getter returns an int with no named PrintWhat member, the getter yields that
      // raw number cast to PrintWhat rather than failing.
      PrintWhat ret = (PrintWhat)PDFLPINVOKE.PrintParams_PrintWhat_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// The value crosses as a single int, so any combination of PrintWhatAnnotFlags members reaches
  /// the native side as the combined number.
  /// </summary>
  public PrintWhatAnnotFlags PrintWhatAnnot {
    set {
      PDFLPINVOKE.PrintParams_PrintWhatAnnot_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PrintWhatAnnotFlags ret = (PrintWhatAnnotFlags)PDFLPINVOKE.PrintParams_PrintWhatAnnot_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean forwarded as is; no managed code here links it to PsLevel or OutputType.
  /// </summary>
  public bool EmitPS {
    set {
      PDFLPINVOKE.PrintParams_EmitPS_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitPS_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Sent as a raw int with no range check in C#; zero or negative values reach the native setter
  /// unchanged, and any rejection shows up as a pending exception from the check below.
  /// </summary>
  public int PsLevel {
    set {
      PDFLPINVOKE.PrintParams_PsLevel_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_PsLevel_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Enum conversion as for PrintWhat; the getter returns the native int cast to OutputType.
  /// </summary>
  public OutputType OutputType {
    set {
      PDFLPINVOKE.PrintParams_OutputType_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      OutputType ret = (OutputType)PDFLPINVOKE.PrintParams_OutputType_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// The Inclusion-typed properties that follow each map to their own native entry point; setting
  /// one does not change the others in managed code.
  /// </summary>
  public Inclusion IncBaseFonts {
    set {
      // Cast to int for the call; an out-of-range Inclusion value is forwarded unchanged.
      PDFLPINVOKE.PrintParams_IncBaseFonts_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncBaseFonts_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Same Inclusion round trip as IncBaseFonts, stored under a separate native field.
  /// </summary>
  public Inclusion IncEmbeddedFonts {
    set {
      PDFLPINVOKE.PrintParams_IncEmbeddedFonts_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncEmbeddedFonts_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Independent Inclusion setting with the same int conversion in both directions.
  /// </summary>
  public Inclusion IncType1Fonts {
    set {
      PDFLPINVOKE.PrintParams_IncType1Fonts_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncType1Fonts_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Independent Inclusion setting; the getter can return a number with no named Inclusion member.
  /// </summary>
  public Inclusion IncTrueTypeFonts {
    set {
      PDFLPINVOKE.PrintParams_IncTrueTypeFonts_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncTrueTypeFonts_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Independent Inclusion setting forwarded through its own native setter and getter.
  /// </summary>
  public Inclusion IncCIDFonts {
    set {
      PDFLPINVOKE.PrintParams_IncCIDFonts_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncCIDFonts_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Inclusion round trip through int, with the pending-error check after each call.
  /// </summary>
  public Inclusion IncProcsets {
    set {
      PDFLPINVOKE.PrintParams_IncProcsets_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncProcsets_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
  /// <summary>
  /// Last of the Inclusion-typed settings, with the same conversion and error check.
  /// </summary>
  public Inclusion IncOtherResources {
    set {
      PDFLPINVOKE.PrintParams_IncOtherResources_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Inclusion ret = (Inclusion)PDFLPINVOKE.PrintParams_IncOtherResources_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitTTFontsFirst {
    set {
      PDFLPINVOKE.PrintParams_EmitTTFontsFirst_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitTTFontsFirst_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through; any page-size effect happens only in native code.
  /// </summary>
  public bool SetPageSize {
    set {
      PDFLPINVOKE.PrintParams_SetPageSize_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_SetPageSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitColorSeps {
    set {
      PDFLPINVOKE.PrintParams_EmitColorSeps_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitColorSeps_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool BinaryOK {
    set {
      PDFLPINVOKE.PrintParams_BinaryOK_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_BinaryOK_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool UseSubFileDecode {
    set {
      PDFLPINVOKE.PrintParams_UseSubFileDecode_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_UseSubFileDecode_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitRawData {
    set {
      PDFLPINVOKE.PrintParams_EmitRawData_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitRawData_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Name used as it stands; a boolean forwarded to its own native field.
  /// </summary>
  public bool TTasT42 {
    set {
      PDFLPINVOKE.PrintParams_TTasT42_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_TTasT42_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Float passed through with no managed validation; NaN, infinity or negative values reach the
  /// native setter as given.
  /// </summary>
  public float Scale {
    set {
      PDFLPINVOKE.PrintParams_Scale_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      float ret = PDFLPINVOKE.PrintParams_Scale_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitHalftones {
    set {
      PDFLPINVOKE.PrintParams_EmitHalftones_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitHalftones_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool CenterCropBox {
    set {
      PDFLPINVOKE.PrintParams_CenterCropBox_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_CenterCropBox_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitSeparableImagesOnly {
    set {
      PDFLPINVOKE.PrintParams_EmitSeparableImagesOnly_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitSeparableImagesOnly_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitDeviceExtGState {
    set {
      PDFLPINVOKE.PrintParams_EmitDeviceExtGState_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitDeviceExtGState_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool UseFontAliasNames {
    set {
      PDFLPINVOKE.PrintParams_UseFontAliasNames_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_UseFontAliasNames_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through, independent of the Rotate and RotateAndCenter properties in managed
  /// code.
  /// </summary>
  public bool EmitPageRotation {
    set {
      PDFLPINVOKE.PrintParams_EmitPageRotation_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitPageRotation_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool Reverse {
    set {
      PDFLPINVOKE.PrintParams_Reverse_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_Reverse_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitPageClip {
    set {
      PDFLPINVOKE.PrintParams_EmitPageClip_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitPageClip_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitTransfer {
    set {
      PDFLPINVOKE.PrintParams_EmitTransfer_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitTransfer_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitBG {
    set {
      PDFLPINVOKE.PrintParams_EmitBG_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitBG_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitUCR {
    set {
      PDFLPINVOKE.PrintParams_EmitUCR_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitUCR_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Enum round trip through int, like PrintWhat; the property name and its FarEastFont type
  /// differ, so the native entry points carry the property name.
  /// </summary>
  public FarEastFont FarEastFontOpt {
    set {
      PDFLPINVOKE.PrintParams_FarEastFontOpt_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      FarEastFont ret = (FarEastFont)PDFLPINVOKE.PrintParams_FarEastFontOpt_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool SuppressCJKSubstitution {
    set {
      PDFLPINVOKE.PrintParams_SuppressCJKSubstitution_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_SuppressCJKSubstitution_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool SuppressCSA {
    set {
      PDFLPINVOKE.PrintParams_SuppressCSA_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_SuppressCSA_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Enum round trip through int; a Duplex value with no named member is forwarded and returned
  /// unchanged.
  /// </summary>
  public Duplex Duplex {
    set {
      PDFLPINVOKE.PrintParams_Duplex_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      Duplex ret = (Duplex)PDFLPINVOKE.PrintParams_Duplex_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Enum round trip through int for the tiling mode.
  /// </summary>
  public PageTilingMode DoTiling {
    set {
      PDFLPINVOKE.PrintParams_DoTiling_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PageTilingMode ret = (PageTilingMode)PDFLPINVOKE.PrintParams_DoTiling_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool Rotate {
    set {
      PDFLPINVOKE.PrintParams_Rotate_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_Rotate_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool HostBasedCM {
    set {
      PDFLPINVOKE.PrintParams_HostBasedCM_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_HostBasedCM_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool SaveVM {
    set {
      PDFLPINVOKE.PrintParams_SaveVM_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_SaveVM_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool DoOPP {
    set {
      PDFLPINVOKE.PrintParams_DoOPP_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_DoOPP_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Typed as int rather than bool, so any integer, not just 0 or 1, is forwarded to the native
  /// side as given.
  /// </summary>
  public int SuppressOPPWhenNoSpots {
    set {
      PDFLPINVOKE.PrintParams_SuppressOPPWhenNoSpots_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_SuppressOPPWhenNoSpots_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool OptimizeForSpeed {
    set {
      PDFLPINVOKE.PrintParams_OptimizeForSpeed_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_OptimizeForSpeed_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool BrokenCRDs {
    set {
      PDFLPINVOKE.PrintParams_BrokenCRDs_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_BrokenCRDs_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool UseMaxVM {
    set {
      PDFLPINVOKE.PrintParams_UseMaxVM_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_UseMaxVM_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Plain int field with a getter as well as a setter; managed code does not update it, so it
  /// changes only when set here or by native code.
  /// </summary>
  public int LastWidth {
    set {
      PDFLPINVOKE.PrintParams_LastWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_LastWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Int counterpart of LastWidth with the same forwarding and the same absence of range checks.
  /// </summary>
  public int LastHeight {
    set {
      PDFLPINVOKE.PrintParams_LastHeight_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_LastHeight_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Unsigned value; a caller passing (uint)-1 in an unchecked context sends 4294967295 unchanged,
  /// since nothing here bounds it.
  /// </summary>
  public uint BitmapResolution {
    set {
      PDFLPINVOKE.PrintParams_BitmapResolution_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      uint ret = PDFLPINVOKE.PrintParams_BitmapResolution_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Unsigned value forwarded with no bounds check, as for BitmapResolution.
  /// </summary>
  public uint GradientResolution {
    set {
      PDFLPINVOKE.PrintParams_GradientResolution_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      uint ret = PDFLPINVOKE.PrintParams_GradientResolution_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Unsigned value forwarded with no bounds check; any limit is enforced only by the native side.
  /// </summary>
  public uint TransparencyQuality {
    set {
      PDFLPINVOKE.PrintParams_TransparencyQuality_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      uint ret = PDFLPINVOKE.PrintParams_TransparencyQuality_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through; independent of the OptionalContentContext property in managed code.
  /// </summary>
  public bool ApplyOCGPrintOverrides {
    set {
      PDFLPINVOKE.PrintParams_ApplyOCGPrintOverrides_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_ApplyOCGPrintOverrides_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool UseFullResolutionJP2KData {
    set {
      PDFLPINVOKE.PrintParams_UseFullResolutionJP2KData_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_UseFullResolutionJP2KData_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitInRipSeps {
    set {
      PDFLPINVOKE.PrintParams_EmitInRipSeps_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitInRipSeps_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Flag combinations cross as one int, so combined PageMarkFlags values round-trip as their
  /// numeric sum of bits.
  /// </summary>
  public PageMarkFlags WhichMarks {
    set {
      PDFLPINVOKE.PrintParams_WhichMarks_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PageMarkFlags ret = (PageMarkFlags)PDFLPINVOKE.PrintParams_WhichMarks_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool WesternMarksStyle {
    set {
      PDFLPINVOKE.PrintParams_WesternMarksStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_WesternMarksStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool DoProofing {
    set {
      PDFLPINVOKE.PrintParams_DoProofing_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_DoProofing_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool InkBlack {
    set {
      PDFLPINVOKE.PrintParams_InkBlack_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_InkBlack_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool PaperWhite {
    set {
      PDFLPINVOKE.PrintParams_PaperWhite_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_PaperWhite_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool UseExecForm {
    set {
      PDFLPINVOKE.PrintParams_UseExecForm_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_UseExecForm_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool Negative {
    set {
      PDFLPINVOKE.PrintParams_Negative_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_Negative_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Typed as int, not bool; any integer is forwarded as given.
  /// </summary>
  public int Mirrorprint {
    set {
      PDFLPINVOKE.PrintParams_Mirrorprint_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_Mirrorprint_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Unsigned count forwarded with no bounds check; zero is passed through like any other value.
  /// </summary>
  public uint NumCollatedCopies {
    set {
      PDFLPINVOKE.PrintParams_NumCollatedCopies_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      uint ret = PDFLPINVOKE.PrintParams_NumCollatedCopies_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool EmitFlatness {
    set {
      PDFLPINVOKE.PrintParams_EmitFlatness_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_EmitFlatness_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Raw int with no enum type on the managed side; callers must supply the numeric codes that the
  /// native side expects.
  /// </summary>
  public int TrapType {
    set {
      PDFLPINVOKE.PrintParams_TrapType_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_TrapType_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Name used as it stands; a boolean forwarded to its own native field, separate from TTasT42.
  /// </summary>
  public bool TTasCIDT2 {
    set {
      PDFLPINVOKE.PrintParams_TTasCIDT2_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_TTasCIDT2_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Raw int forwarded unchanged; no enum constrains it here.
  /// </summary>
  public int MarkStyle {
    set {
      PDFLPINVOKE.PrintParams_MarkStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.PrintParams_MarkStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Float forwarded unchanged, with no managed check on its sign or on NaN.
  /// </summary>
  public float LineWidth {
    set {
      PDFLPINVOKE.PrintParams_LineWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      float ret = PDFLPINVOKE.PrintParams_LineWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool MacQDPrinter {
    set {
      PDFLPINVOKE.PrintParams_MacQDPrinter_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_MacQDPrinter_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Boolean pass-through.
  /// </summary>
  public bool DisableFlattening {
    set {
      PDFLPINVOKE.PrintParams_DisableFlattening_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.PrintParams_DisableFlattening_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Object-valued property: the setter passes only the native handle of value, and the getter gets
  /// its wrapper from the object factory.
  /// </summary>
  public Rect BoundingBox {
    set {
      // Only the handle taken from value crosses the boundary; this wrapper stores no reference to
      // value afterwards.
      PDFLPINVOKE.PrintParams_BoundingBox_set(swigCPtr, Rect.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The native getter must run first; the wrapper returned below comes from
      // SWIGObjectFactory.Retrieve, not from cPtr.
      IntPtr cPtr = PDFLPINVOKE.PrintParams_BoundingBox_get(swigCPtr);
      // Retrieval happens before the error check, so when an error is pending, the retrieved Rect
      // is dropped and the exception is thrown.
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Same handle-in, factory-out pattern as BoundingBox, for the OptionalContentContext type.
  /// </summary>
  public OptionalContentContext OptionalContentContext {
    set {
      // The value's native handle is passed through OptionalContentContext.getCPtr; this wrapper
      // keeps no managed reference to value.
      PDFLPINVOKE.PrintParams_OptionalContentContext_set(swigCPtr, OptionalContentContext.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      IntPtr cPtr = PDFLPINVOKE.PrintParams_OptionalContentContext_get(swigCPtr);
      // Cast from the factory result; a wrong type from the factory surfaces as
      // InvalidCastException.
      OptionalContentContext ret = (OptionalContentContext)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Exposed as a managed IList, but the data lives natively; both directions copy, so editing a
  /// returned list changes nothing until it is assigned back.
  /// </summary>
  public System.Collections.Generic.IList<Dalrifen.PDFL.PageRange> PageRanges {
    set {
      // Copies the caller's list into a new PageRangeVector before the call; a null list is passed
      // as a null vector to getCPtr rather than as an empty one.
      PDFLPINVOKE.PrintParams_PageRanges_set(swigCPtr, PageRangeVector.getCPtr(value == null ? null : new PageRangeVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The native getter returns a vector pointer that this getter then takes ownership of.
      IntPtr cPtr = PDFLPINVOKE.PrintParams_PageRanges_get(swigCPtr);
      // A zero pointer gives a null result, but only after the pending error is checked, so a
      // native failure still throws instead of looking like "no ranges".
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      // Wrapped with ownership true so that leaving the using block disposes the native vector
      // once its elements have been copied out.
      using (var vector = new PageRangeVector(cPtr, true)) {
        {
          if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
          // Copies every PageRange into a new List before the vector is disposed; for example,
          // three native ranges give a three-element list that stays valid after disposal.
          return new System.Collections.Generic.List<Dalrifen.PDFL.PageRange>(vector);
        }
      }
    }
  }

  /// <summary>
  /// Float forwarded unchanged to the native field; no managed link to BitmapResolution or
  /// GradientResolution.
  /// </summary>
  public float FlattenInfoExternalDPI {
    set {
      PDFLPINVOKE.PrintParams_FlattenInfoExternalDPI_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      float ret = PDFLPINVOKE.PrintParams_FlattenInfoExternalDPI_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
