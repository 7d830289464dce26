/*
 * Wraps a native extended graphics state whose rendering parameters are read and written directly
 * on the native object; no managed copy is kept. The public constructor creates a native instance
 * and adopts it through the factory and the ownership-transfer constructor. Booleans and doubles
 * cross as primitives, enums as ints, and Function values as handles. The transfer list is copied
 * into and out of a native vector on each access, and the backing PDFDict can only be read.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class ExtendedGraphicState : IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal ExtendedGraphicState(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ExtendedGraphicState obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~ExtendedGraphicState() {
    // On the finalizer path, Dispose(false) still deletes the native object if this wrapper owns
    // it, but it skips DisposeChildren.
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    // After an explicit Dispose the finalizer is suppressed, so garbage collection does not visit
    // the native object again.
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      // A zero handle means the object is already disposed or was never attached, so repeated
      // Dispose calls do nothing.
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if(disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ExtendedGraphicState(swigCPtr);
        }
        // The handle is reset whether or not this wrapper owned the object. Any later property
        // call therefore passes a zero handle.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }
  internal static ExtendedGraphicState ConstructorRetrieve(global::System.IntPtr ignored) {
    global::System.Object o = PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return (ExtendedGraphicState)o;
  }

  /// <summary>
  /// Its single member, Signifier, equals default(InternalConstruct). The enum exists only to
  /// select the ownership-transfer constructor over the other overloads.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  internal ExtendedGraphicState(ExtendedGraphicState rhs, InternalConstruct signifier) {
    if (rhs == null)
    { swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero); swigCMemOwn = false; return; }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// ConstructorRetrieve discards the return value of new_ExtendedGraphicState and takes the
  /// wrapper from the factory. Ownership then moves into this instance before the pending-exception
  /// check runs.
  /// </summary>
  public ExtendedGraphicState() : this(ConstructorRetrieve(PDFLPINVOKE.new_ExtendedGraphicState()), default(InternalConstruct))
{
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.ExtendedGraphicState_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public bool ApplyOverprintForStroking {
    set {
      PDFLPINVOKE.ExtendedGraphicState_ApplyOverprintForStroking_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ExtendedGraphicState_ApplyOverprintForStroking_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool ApplyOverprintForOtherThanStroking {
    set {
      PDFLPINVOKE.ExtendedGraphicState_ApplyOverprintForOtherThanStroking_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ExtendedGraphicState_ApplyOverprintForOtherThanStroking_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public OverprintMode OverprintMode {
    set {
      // The enum travels as its int value. On reading, the int is cast back without a range check,
      // so a native value with no matching OverprintMode member comes back as an unnamed enum
      // value.
      PDFLPINVOKE.ExtendedGraphicState_OverprintMode_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      OverprintMode ret = (OverprintMode)PDFLPINVOKE.ExtendedGraphicState_OverprintMode_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool ApplyAutoStroke {
    set {
      PDFLPINVOKE.ExtendedGraphicState_ApplyAutoStroke_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ExtendedGraphicState_ApplyAutoStroke_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public BlendMode BlendMode {
    set {
      // This follows the same int round trip as OverprintMode, with the same absence of a range
      // check on reading.
      PDFLPINVOKE.ExtendedGraphicState_BlendMode_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      BlendMode ret = (BlendMode)PDFLPINVOKE.ExtendedGraphicState_BlendMode_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double OpacityForStroking {
    set {
      PDFLPINVOKE.ExtendedGraphicState_OpacityForStroking_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.ExtendedGraphicState_OpacityForStroking_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double OpacityForOtherThanStroking {
    set {
      PDFLPINVOKE.ExtendedGraphicState_OpacityForOtherThanStroking_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.ExtendedGraphicState_OpacityForOtherThanStroking_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool AlphaIsShape {
    set {
      PDFLPINVOKE.ExtendedGraphicState_AlphaIsShape_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ExtendedGraphicState_AlphaIsShape_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool TextKnockout {
    set {
      PDFLPINVOKE.ExtendedGraphicState_TextKnockout_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.ExtendedGraphicState_TextKnockout_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double SmoothnessTolerance {
    set {
      PDFLPINVOKE.ExtendedGraphicState_SmoothnessTolerance_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.ExtendedGraphicState_SmoothnessTolerance_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Function BlackGeneration {
    set {
      // Function.getCPtr maps a null Function to a zero handle, so assigning null sends a null
      // pointer to the native setter.
      PDFLPINVOKE.ExtendedGraphicState_BlackGeneration_set(swigCPtr, Function.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The native getter's return value is not used. The result is taken from the factory, and
      // the cast only requires it to be a Function or null. This happens before any pending
      // exception is checked.
      PDFLPINVOKE.ExtendedGraphicState_BlackGeneration_get(swigCPtr);
      Function ret = (Function)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Function UndercolorRemoval {
    set {
      PDFLPINVOKE.ExtendedGraphicState_UndercolorRemoval_set(swigCPtr, Function.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.ExtendedGraphicState_UndercolorRemoval_get(swigCPtr);
      Function ret = (Function)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public global::System.Collections.Generic.IList<Function> TransferFunction {
    set {
      // A null list sends a zero pointer. Otherwise the Function references are copied into a new
      // FunctionPtrVector for the call.
      PDFLPINVOKE.ExtendedGraphicState_TransferFunction_set(swigCPtr, FunctionPtrVector.getCPtr(value == null ? null : new FunctionPtrVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.ExtendedGraphicState_TransferFunction_get(swigCPtr);
      if (cPtr == global::System.IntPtr.Zero)
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        else return null;
      // This wrapper owns the native vector and is disposed when the using block ends, after its
      // elements have been copied into a new List. That list is detached, so changes reach the
      // native state only when it is assigned back.
      using (FunctionPtrVector csValueList = new FunctionPtrVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        global::System.Collections.Generic.List<Function> sValueList = new global::System.Collections.Generic.List<Function>(csValueList);
        return sValueList;
      }
    }
  }

  public PDFDict PDFDict {
    get {
      // The property is read-only. The dictionary comes from the factory after the native getter
      // runs, not from the getter's return value.
      PDFLPINVOKE.ExtendedGraphicState_PDFDict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
}

}
