/*
 * Wraps a native circle annotation on a page and exposes appearance generation and border
 * settings. Each public constructor calls the native constructor and then takes the resulting
 * managed object from SWIGObjectFactory. It adopts that object's handle through the internal copy
 * constructor. Disposal deletes the circle-specific handle and then defers to the Annotation base.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class CircleAnnotation : Annotation {
  private HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer upcast to Annotation, while this class keeps the original
  /// pointer.
  /// </summary>
  internal CircleAnnotation(nint cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CircleAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(CircleAnnotation obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Ownership is cleared before delete_CircleAnnotation, so base.Dispose, called last and still
  /// inside the lock, sees the shared flag as false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CircleAnnotation(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The pointer argument is unused; it only forces the native call to run before Retrieve takes
  /// the object that call produced.
  /// </summary>
  internal static CircleAnnotation ConstructorRetrieve(global::System.IntPtr ignored) { return (CircleAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); }
  /// <summary>
  /// Copies the retrieved object's handle, leaving the remaining state to the base constructor; a
  /// null rhs leaves a zero handle.
  /// </summary>
  internal CircleAnnotation(CircleAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// The pending-exception check runs only after the factory object has been retrieved and adopted.
  /// </summary>
  public CircleAnnotation(Page page, Rect initialRect) : this(ConstructorRetrieve(PDFLPINVOKE.new_CircleAnnotation__SWIG_0(Page.getCPtr(page), Rect.getCPtr(initialRect))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same as the two-argument constructor, with addAfter passed to the native side.
  /// </summary>
  public CircleAnnotation(Page page, Rect initialRect, int addAfter) : this(ConstructorRetrieve(PDFLPINVOKE.new_CircleAnnotation__SWIG_1(Page.getCPtr(page), Rect.getCPtr(initialRect), addAfter)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native call leaves its Form result in SWIGObjectFactory, which is read right away.
  /// </summary>
  public override Form GenerateAppearance() {
    PDFLPINVOKE.CircleAnnotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.CircleAnnotation_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public double BorderStyleWidth {
    set {
      PDFLPINVOKE.CircleAnnotation_BorderStyleWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.CircleAnnotation_BorderStyleWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string BorderStyle {
    set {
      PDFLPINVOKE.CircleAnnotation_BorderStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.CircleAnnotation_BorderStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public System.Collections.Generic.IList<double> BorderStyleDashPattern {
    set {
      // A null list is passed as a null vector; otherwise the values are copied into a new native
      // DoubleVector.
      PDFLPINVOKE.CircleAnnotation_BorderStyleDashPattern_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // A zero pointer gives null. Otherwise the owned native vector is copied into a new List and
      // freed, so edits to the returned list do not reach the annotation unless it is assigned
      // back.
      global::System.IntPtr cPtr = PDFLPINVOKE.CircleAnnotation_BorderStyleDashPattern_get(swigCPtr);
      if (cPtr == global::System.IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (DoubleVector ret = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new System.Collections.Generic.List<double>(ret);
      }
    } 
  }

}

}
