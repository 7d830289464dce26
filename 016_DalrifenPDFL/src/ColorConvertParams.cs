namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

/** @brief Parameters that describe what to convert and how to convert it */
public class ColorConvertParams : global::System.IDisposable {
  /// <summary>
  /// Wrapped native pointer. HandleRef ties it to this wrapper, so the wrapper cannot be collected
  /// while a native call that uses it is still running.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True only while this wrapper must delete the native object. Dispose and the ownership-moving
  /// constructor clear it.
  /// </summary>
  protected bool swigCMemOwn;

  internal ColorConvertParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ColorConvertParams obj) {
    // A null wrapper maps to a zero handle, so the native side receives a null pointer and no
    // NullReferenceException is raised here.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~ColorConvertParams() {
    // This is the finalizer path. Because disposing is false, DisposeChildren is skipped and only
    // the native object is deleted.
    Dispose(false);
  }

  /** @brief Release any resources associated with this ColorConvertParams */
  public void Dispose() {
    Dispose(true);
    // The native object is already released, so a finalizer run would only repeat a Dispose that
    // does nothing.
    global::System.GC.SuppressFinalize(this);
  }

  /** @brief Release any resources associated with this ColorConvertParams

  @param[in] disposing true if disposing explicitly, false when destroyed during garbage collection
  */
  public virtual void Dispose(bool disposing) {
    // The lock makes concurrent Dispose calls run one after the other, so the native delete
    // happens at most once.
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            // Children are released only on an explicit Dispose, because during finalization other
            // managed objects may already have been finalized.
            DisposeChildren();
          }
          // The flag is cleared before the delete, so a repeated Dispose never reaches the delete
          // again.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ColorConvertParams(swigCPtr);
        }
        // The handle is zeroed even when this wrapper never owned it, so later calls through this
        // wrapper pass a null pointer.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

/** @cond included_for_C_code */
/***INTERNAL METHODS:   The methods below can be seen in the generated interfaces but are for internal use and should NOT be visible in documentation *****/

  internal static ColorConvertParams ConstructorRetrieve(global::System.IntPtr ignored) {
    // The pointer argument is ignored. It exists so the native constructor call is evaluated
    // before the wrapper is taken from SWIGObjectFactory.
    return (ColorConvertParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

// Move ownership of the object represented by rhs to lhs
  internal ColorConvertParams(ColorConvertParams rhs, InternalConstruct signifier) {
/* If rhs is null, lhs should be null. */
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      // rhs keeps the same pointer but loses ownership. Its Dispose then only zeroes its handle,
      // and the native object is deleted once, by the new wrapper.
      rhs.swigCMemOwn = false;
    }
  }

  internal enum InternalConstruct {
    Signifier
  }

/** @endcond */
/** @cond */
  /**
  * Creates a ColorConvertParams object. Caller takes ownership of ColorConvertParams.
  *
  *
  *<em> <para> 8.0.0</para></em>
  *
  * @param convActions Actions used in conversion.
  */
  public ColorConvertParams(IList<ColorConvertActions> convActions) : this(ConstructorRetrieve(PDFLPINVOKE.new_ColorConvertParams(ColorConvertActionsVector.getCPtr(new ColorConvertActionsVector(convActions)))), InternalConstruct.Signifier) {
    // Native errors are recorded as pending and rethrown here as managed exceptions. Every native
    // call in this class is followed by this check.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

/** @endcond */
/***END OF INTERNAL METHODS *****/

  /** @cond included_for_C_code */
  void DisposeChildren() {
    PDFLPINVOKE.ColorConvertParams_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @endcond */


  /** @cond included_for_C_code */
  /* Disable documentation */
  public IList<Dalrifen.PDFL.ColorConvertActions> ColorConvActions {
    set {
      // A null list is passed as a null native pointer, not as an empty vector.
      PDFLPINVOKE.ColorConvertParams_ColorConvActions_set(swigCPtr, ColorConvertActionsVector.getCPtr(value == null ? null : new ColorConvertActionsVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      IntPtr ptr = PDFLPINVOKE.ColorConvertParams_ColorConvActions_get(swigCPtr);
      // A null native pointer reads as null, not as an empty list. A pending error is still
      // rethrown first.
      if (ptr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }

      // This wrapper owns the native vector and frees it when the using block ends. The items are
      // therefore copied (CopyTo gives owning copies) into a new List first, and the returned list
      // is separate from this object.
      using (var sequence = new ColorConvertActionsVector(ptr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        var items = new Dalrifen.PDFL.ColorConvertActions[sequence.Count];
        sequence.CopyTo(items);
        return new List<Dalrifen.PDFL.ColorConvertActions>(items);
      }
    } 
  }

  /** @endcond */

  /** @endcond */

  /** @brief Determines whether this conversion can perform lossy compression. 
  */
  public bool AllowLossyCompression {
    set {
      PDFLPINVOKE.ColorConvertParams_AllowLossyCompression_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ColorConvertParams_AllowLossyCompression_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The default ColorProfile for CMYK objects that do not have a profile assigned

  Valid profiles: Device, sRGB, AdobeRGB, ISOCoated_V2_eci, Gray22, and Unknown

  The default value is ColorProfile#Device, which means that uncalibrated CMYK colors will stay uncalibrated

  @see ColorProfile for description of possible values
  */
  public ColorProfile DefaultCMYK {
    set {
      // The enum travels as its int value, so ColorProfile numbering must match the native
      // numbering. The same holds for DefaultGray and DefaultRGB.
      PDFLPINVOKE.ColorConvertParams_DefaultCMYK_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      ColorProfile ret = (ColorProfile)PDFLPINVOKE.ColorConvertParams_DefaultCMYK_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The default ColorProfile for gray objects that do not have a profile assigned

  Valid profiles: Device, sRGB, AdobeRGB, ISOCoated_V2_eci, Gray22, and Unknown

  The default value is ColorProfile#Device, which means that uncalibrated gray colors will stay uncalibrated
  @see ColorProfile for description of possible values
  */
  public ColorProfile DefaultGray {
    set {
      PDFLPINVOKE.ColorConvertParams_DefaultGray_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      ColorProfile ret = (ColorProfile)PDFLPINVOKE.ColorConvertParams_DefaultGray_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The default ColorProfile for RGB objects that do not have a profile assigned

  Valid profiles: Device, sRGB, AdobeRGB, ISOCoated_V2_eci, Gray22, and Unknown

  The default value is ColorProfile#Device, which means that uncalibrated RGB colors will stay uncalibrated
  @see ColorProfile for description of possible values
  */
  public ColorProfile DefaultRGB {
    set {
      PDFLPINVOKE.ColorConvertParams_DefaultRGB_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      ColorProfile ret = (ColorProfile)PDFLPINVOKE.ColorConvertParams_DefaultRGB_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The RenderIntent to use for conversion of CMYK objects

  Possible profiles: Perceptual, RelativeColorimetric, Saturation, AbsoluteColorimetric, Preserve, and Unknown

  The default value is RenderIntent#Unknown, which means that each catalog will be checked individually for
  information as to what RenderIntent to use to convert each object within it.
  @see RenderIntent for descriptions of possible values
  */
  public RenderIntent IntentCMYK {
    set {
      // RenderIntent travels as its int value, so its numbering must match the native side. The
      // same holds for IntentGray and IntentRGB.
      PDFLPINVOKE.ColorConvertParams_IntentCMYK_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      RenderIntent ret = (RenderIntent)PDFLPINVOKE.ColorConvertParams_IntentCMYK_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The RenderIntent to use for conversion of gray objects

  Possible profiles: Perceptual, RelativeColorimetric, Saturation, AbsoluteColorimetric, Preserve, and Unknown

  The default value is RenderIntent#Unknown, which means that each catalog will be checked individually for
  information as to what RenderIntent to use to convert each object within it.
  @see RenderIntent for descriptions of possible values
  */
  public RenderIntent IntentGray {
    set {
      PDFLPINVOKE.ColorConvertParams_IntentGray_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      RenderIntent ret = (RenderIntent)PDFLPINVOKE.ColorConvertParams_IntentGray_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief The RenderIntent to use for conversion of RGB objects

  Possible profiles: Perceptual, RelativeColorimetric, Saturation, AbsoluteColorimetric, Preserve, and Unknown

  The default value is RenderIntent#Unknown, which means that each catalog will be checked individually for
  information as to what RenderIntent to use to convert each object within it.
  @see RenderIntent for descriptions of possible values
  */
  public RenderIntent IntentRGB {
    set {
      PDFLPINVOKE.ColorConvertParams_IntentRGB_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      RenderIntent ret = (RenderIntent)PDFLPINVOKE.ColorConvertParams_IntentRGB_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
