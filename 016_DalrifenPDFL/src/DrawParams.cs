/*
 * Holds rendering settings in a native object and exposes each one as a property; each accessor
 * makes one native call on swigCPtr, followed by a check that throws any pending native exception.
 * Enum and flag values travel as ints. Rect, Matrix, ColorSpace and the other wrapped types go in
 * through their getCPtr handles and come back as wrappers taken from SWIGObjectFactory.Retrieve
 * after the getter's native call. Both public constructors obtain a wrapper that way and then move
 * its handle and ownership into the new object. Dispose deletes the native object only while this
 * wrapper owns it.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

/**
 * Indicates which parts of a page are to be rendered and may also modify how pages are rendered.
 */

/// <summary>
/// Contains rendering parameters.  
/// <para>
/// They determine which parts of an image are to be rendered, which CMS profiles are used for
/// color conversion, and how pages are rendered.
/// </para>
/// </summary>
public partial class DrawParams : IDisposable {
  /// <summary>
  /// Native pointer used by every call; set to a zero handle once disposed.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// Cleared when ownership passes to another wrapper or the object is deleted, so a wrapper that
  /// gave up ownership never frees the native object.
  /// </summary>
  protected bool swigCMemOwn;

  internal DrawParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// Null maps to a zero pointer, so assigning null to UpdateRect, Matrix or another wrapped
  /// property passes a null pointer to the native setter.
  /// </summary>
  internal static HandleRef getCPtr(DrawParams obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~DrawParams() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Locked so the finalizer and Dispose cannot both delete. Native children are released only on
  /// an explicit Dispose, never from the finalizer, and ownership is cleared before
  /// delete_DrawParams.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DrawParams(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }


  /// <summary>
  /// The argument is the native constructor's result and is ignored; evaluating it forces that call
  /// to run first, and the wrapper is then taken from SWIGObjectFactory.
  /// </summary>
  internal static DrawParams ConstructorRetrieve(global::System.IntPtr ignored) {
    return (DrawParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  /// <summary>
  /// Its only role is to select the handle-moving constructor below rather than the public copy
  /// constructor, whose first parameter has the same type.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves rhs's pointer and ownership into this object and clears rhs's flag. When rhs is later
  /// disposed or collected, it only zeroes its handle and leaves the native object to this wrapper.
  /// A null rhs yields an empty, non-owning wrapper.
  /// </summary>
  internal DrawParams(DrawParams rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    // The new HandleRef names this wrapper, so this object stays alive during native calls.
    swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// Stored natively as an int; the getter casts the int back to DrawFlags, and an enum cast does
  /// not check it against the defined values.
  /// </summary>
  public DrawFlags Flags {
    set {
      PDFLPINVOKE.DrawParams_Flags_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      DrawFlags ret = (DrawFlags)PDFLPINVOKE.DrawParams_Flags_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public SmoothFlags SmoothFlags {
    set {
      PDFLPINVOKE.DrawParams_SmoothFlags_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      SmoothFlags ret = (SmoothFlags)PDFLPINVOKE.DrawParams_SmoothFlags_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool BypassCopyPerm {
    set {
      PDFLPINVOKE.DrawParams_BypassCopyPerm_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.DrawParams_BypassCopyPerm_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool EnableBlackPointCompensation {
    set {
      PDFLPINVOKE.DrawParams_EnableBlackPointCompensation_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.DrawParams_EnableBlackPointCompensation_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool EnableThinLineHeuristics {
    set {
      PDFLPINVOKE.DrawParams_EnableThinLineHeuristics_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.DrawParams_EnableThinLineHeuristics_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Like Flags and SmoothFlags, converted through int in both directions.
  /// </summary>
  public RenderIntent RenderIntent {
    set {
      PDFLPINVOKE.DrawParams_RenderIntent_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      RenderIntent ret = (RenderIntent)PDFLPINVOKE.DrawParams_RenderIntent_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Builds a default native object and then adopts the retrieved wrapper's handle and ownership;
  /// the pending check runs only after that adoption.
  /// </summary>
  public DrawParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_DrawParams__SWIG_0()), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Copies rhs on the native side through its handle, which is a zero pointer when rhs is null.
  /// The new object owns the copy, and rhs keeps its own native object.
  /// </summary>
  public DrawParams(DrawParams rhs) : this(ConstructorRetrieve(PDFLPINVOKE.new_DrawParams__SWIG_1(DrawParams.getCPtr(rhs))), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Called only from Dispose(true), just before delete_DrawParams; a native error here is thrown
  /// before the delete runs.
  /// </summary>
  private void DisposeChildren() {
    PDFLPINVOKE.DrawParams_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The setter sends the Rect's handle. The getter ignores the native call's return and takes the
  /// Rect from SWIGObjectFactory.Retrieve, casting it before the pending check.
  /// </summary>
  public Rect UpdateRect {
    set {
      PDFLPINVOKE.DrawParams_UpdateRect_set(swigCPtr, Rect.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_UpdateRect_get(swigCPtr);
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Rect DestRect {
    set {
      PDFLPINVOKE.DrawParams_DestRect_set(swigCPtr, Rect.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_DestRect_get(swigCPtr);
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// The fully qualified name refers to the Matrix type rather than this property of the same name.
  /// </summary>
  public Matrix Matrix {
    set {
      PDFLPINVOKE.DrawParams_Matrix_set(swigCPtr, Dalrifen.PDFL.Matrix.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_Matrix_get(swigCPtr);
      Matrix ret = (Matrix)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// CancelProc and ProgressProc pass wrapper objects by handle, like the Rect properties; a null
  /// value becomes a zero pointer.
  /// </summary>
  public CancelProc CancelProc {
    set {
      PDFLPINVOKE.DrawParams_CancelProc_set(swigCPtr, Dalrifen.PDFL.CancelProc.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_CancelProc_get(swigCPtr);
      CancelProc ret = (CancelProc)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public RenderProgressProc ProgressProc {
    set {
      PDFLPINVOKE.DrawParams_ProgressProc_set(swigCPtr, RenderProgressProc.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_ProgressProc_get(swigCPtr);
      RenderProgressProc ret = (RenderProgressProc)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public ColorSpace ColorSpace {
    set {
      PDFLPINVOKE.DrawParams_ColorSpace_set(swigCPtr, Dalrifen.PDFL.ColorSpace.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_ColorSpace_get(swigCPtr);
      ColorSpace ret = (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public OptionalContentContext OptionalContentContext {
    set {
      PDFLPINVOKE.DrawParams_OptionalContentContext_set(swigCPtr, Dalrifen.PDFL.OptionalContentContext.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.DrawParams_OptionalContentContext_get(swigCPtr);
      OptionalContentContext ret = (OptionalContentContext)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Unlike ColorSpace, this is an enum sent as an int rather than a wrapped object.
  /// </summary>
  public ColorProfile ICCProfile {
    set {
      PDFLPINVOKE.DrawParams_ICCProfile_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      ColorProfile ret = (ColorProfile)PDFLPINVOKE.DrawParams_ICCProfile_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Passed straight to and from PDFLPINVOKE, with no null or empty check here.
  /// </summary>
  public string ICCProfileCustomPath {
    set {
      PDFLPINVOKE.DrawParams_ICCProfileCustomPath_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.DrawParams_ICCProfileCustomPath_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
