/*
 * Holds flattening settings in a native object: four booleans, four integers, three
 * compression-scheme enums, two FlattenerQualitySetting values and a profile description string.
 * Every property reads or writes the native object directly, so nothing is cached on the managed
 * side, and each access is a native call followed by a pending-exception check. Both public
 * constructors build the native object, pick up the wrapper the object factory produced, and take
 * over its handle and ownership. Dispose then releases children and the native object when this
 * wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class FlattenTransparencyParams : global::System.IDisposable {
  /// <summary>
  /// Zeroed after Dispose; the ownership flag below is cleared before the native delete, so the
  /// delete runs at most once.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  /// <summary>
  /// Used when a native pointer already exists; ownership is whatever the caller passes, with no
  /// factory involved.
  /// </summary>
  internal FlattenTransparencyParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FlattenTransparencyParams obj) {
    // A null wrapper maps to a zero handle rather than throwing.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~FlattenTransparencyParams() {
    // Finalization passes false, which skips DisposeChildren.
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    // Serialized by locking the instance; a zero handle makes repeat calls do nothing, and a
    // non-owning wrapper only forgets its handle.
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FlattenTransparencyParams(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }
  internal static FlattenTransparencyParams ConstructorRetrieve(global::System.IntPtr ignored) {
    // Returns the factory's pending object and ignores the pointer argument, which exists only to
    // make the native constructor run first.
    return (FlattenTransparencyParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves handle and ownership from the factory object into this instance and clears the source
  /// flag, so at most one wrapper deletes the native object.
  /// </summary>
  internal FlattenTransparencyParams(FlattenTransparencyParams rhs, FlattenTransparencyParams.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    }
    else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// No settings are passed, so every value is whatever the native object starts with.
  /// </summary>
  public FlattenTransparencyParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_FlattenTransparencyParams__SWIG_0()), default(FlattenTransparencyParams.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Arguments are passed in declaration order with no managed range checks; for example
  /// InternalDPI 300 and ExternalDPI 1200 reach the native constructor unchanged, and any error it
  /// records is thrown after construction. The enum, string and time settings are not parameters
  /// and must be set through their properties afterwards.
  /// </summary>
  public FlattenTransparencyParams(bool UseTextOutlines, bool ConvertStrokesToOutlines, bool ClipComplexRegions, int InternalDPI, int ExternalDPI, bool PreserveOverprint, int Quality) : this(ConstructorRetrieve(PDFLPINVOKE.new_FlattenTransparencyParams__SWIG_1(UseTextOutlines, ConvertStrokesToOutlines, ClipComplexRegions, InternalDPI, ExternalDPI, PreserveOverprint, Quality)), default(FlattenTransparencyParams.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    // Native child release, run only from an explicit Dispose.
    PDFLPINVOKE.FlattenTransparencyParams_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public bool UseTextOutlines {
    set {
      // Each setter writes straight through to the native object; a later get returns whatever
      // native code stored, and nothing here checks that it equals the value set.
      PDFLPINVOKE.FlattenTransparencyParams_UseTextOutlines_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.FlattenTransparencyParams_UseTextOutlines_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool ConvertStrokesToOutlines {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_ConvertStrokesToOutlines_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.FlattenTransparencyParams_ConvertStrokesToOutlines_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool ClipComplexRegions {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_ClipComplexRegions_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.FlattenTransparencyParams_ClipComplexRegions_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// No range check on the managed side: zero, negative or very large values are handed to native
  /// code, and only an error it records surfaces, through the pending-exception check.
  /// </summary>
  public int InternalDPI {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_InternalDPI_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_InternalDPI_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int ExternalDPI {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_ExternalDPI_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_ExternalDPI_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool PreserveOverprint {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_PreserveOverprint_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.FlattenTransparencyParams_PreserveOverprint_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Quality is a plain int here, apart from the enum-typed ColorImageQuality and GrayImageQuality
  /// below.
  /// </summary>
  public int Quality {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_Quality_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_Quality_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public FlattenerColorCompression ColorCompressionScheme {
    set {
      // Enum values cross as their int value. On read the native int is cast back without
      // validation, so a number with no matching FlattenerColorCompression member still comes back
      // as that numeric enum value.
      PDFLPINVOKE.FlattenTransparencyParams_ColorCompressionScheme_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_ColorCompressionScheme_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (FlattenerColorCompression)ret;
    } 
  }

  /// <summary>
  /// The gray and mono schemes use the same int round trip, each with its own enum type, so one
  /// scheme's values cannot be assigned to another without an explicit cast.
  /// </summary>
  public FlattenerGrayCompression GrayCompressionScheme {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_GrayCompressionScheme_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_GrayCompressionScheme_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (FlattenerGrayCompression)ret;
    } 
  }

  public FlattenerMonoCompression MonoCompressionScheme {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_MonoCompressionScheme_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_MonoCompressionScheme_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (FlattenerMonoCompression)ret;
    } 
  }

  /// <summary>
  /// ColorImageQuality and GrayImageQuality share the FlattenerQualitySetting type but are set and
  /// read through separate native entry points.
  /// </summary>
  public FlattenerQualitySetting ColorImageQuality {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_ColorImageQuality_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_ColorImageQuality_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (FlattenerQualitySetting)ret;
    } 
  }

  public FlattenerQualitySetting GrayImageQuality {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_GrayImageQuality_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_GrayImageQuality_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (FlattenerQualitySetting)ret;
    } 
  }

  /// <summary>
  /// The string is marshalled across the native boundary on every set and every get.
  /// </summary>
  public string ProfileDescription {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_ProfileDescription_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.FlattenTransparencyParams_ProfileDescription_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// A plain int with no unit conversion or check in this wrapper; the value goes to native code as
  /// given.
  /// </summary>
  public int MaxPageFlatteningTime {
    set {
      PDFLPINVOKE.FlattenTransparencyParams_MaxPageFlatteningTime_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FlattenTransparencyParams_MaxPageFlatteningTime_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
