/*
 * Wraps a native ink annotation, built on the Annotation wrapper, whose scribbles are lists of
 * points. The constructors create the annotation on a page within an initial rectangle, optionally
 * with an addAfter value, and adopt the wrapper the native layer registered with the object
 * factory. Scribbles are read, added and removed by index through native calls, with point lists
 * copied across in PointVector buffers. Border width, style name and dash pattern pass straight
 * through. Each public method and property rethrows any exception the native side left pending.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
namespace Dalrifen.PDFL {
public class InkAnnotation : Annotation {
  private HandleRef swigCPtr;

  /// <summary>
  /// Annotation keeps the upcast pointer, while this class keeps the original pointer for its
  /// InkAnnotation calls.
  /// </summary>
  internal InkAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.InkAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(InkAnnotation obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // Ownership is dropped before the delete so a second Dispose cannot free twice;
          // base.Dispose then releases the Annotation level.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_InkAnnotation(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static InkAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (InkAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  /// <summary>
  /// Copies rhs's handle; any transfer of ownership is handled by the Annotation constructor it
  /// chains to.
  /// </summary>
  internal InkAnnotation(InkAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }
  /// <summary>
  /// The native constructor runs as the argument of ConstructorRetrieve, and this object then
  /// adopts the wrapper the factory returns.
  /// </summary>
  public InkAnnotation(Page page, Rect initialRect) : this(ConstructorRetrieve(PDFLPINVOKE.new_InkAnnotation__SWIG_0(Page.getCPtr(page), Rect.getCPtr(initialRect))), new Annotation.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// addAfter is passed unchanged to the native constructor; it is the only difference from the
  /// two-argument overload.
  /// </summary>
  public InkAnnotation(Page page, Rect initialRect, int addAfter) : this(ConstructorRetrieve(PDFLPINVOKE.new_InkAnnotation__SWIG_1(Page.getCPtr(page), Rect.getCPtr(initialRect), addAfter)), new Annotation.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The Form is taken from the object factory once the native call has run.
  /// </summary>
  public override Form GenerateAppearance() {
    IntPtr cPtr = PDFLPINVOKE.InkAnnotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// A zero pointer from the native side gives null after any pending exception is thrown.
  /// Otherwise the points are copied into a new List, and the native vector is freed at the end of
  /// the using block.
  /// </summary>
  public IList<Point> GetScribble(int index) {
    IntPtr cPtr = PDFLPINVOKE.InkAnnotation_GetScribble(swigCPtr, index);
    if (cPtr == IntPtr.Zero) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return null;
    }
    using (PointVector vec = new PointVector(cPtr, true)) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return new List<Point>(vec);
    }
  }

  public void AddScribble(IList<Point> scribble) {
    // The caller's list is copied into a new PointVector before the native call.
    PDFLPINVOKE.InkAnnotation_AddScribble(swigCPtr, PointVector.getCPtr(new PointVector(scribble)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void RemoveScribble(int index) {
    // The index is passed unchanged to the native side, and any failure comes back as a pending
    // exception thrown on the next line.
    PDFLPINVOKE.InkAnnotation_RemoveScribble(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  private void DisposeChildren() {
    PDFLPINVOKE.InkAnnotation_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public int NumScribbles {
    get {
      // The scribble count is read from the native object on each access; valid GetScribble
      // indexes depend on the native side.
      int ret = PDFLPINVOKE.InkAnnotation_NumScribbles_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double BorderStyleWidth {
    get {
      double ret = PDFLPINVOKE.InkAnnotation_BorderStyleWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.InkAnnotation_BorderStyleWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public string BorderStyle {
    get {
      string ret = PDFLPINVOKE.InkAnnotation_BorderStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.InkAnnotation_BorderStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public IList<double> BorderStyleDashPattern {
    get {
      IntPtr cPtr = PDFLPINVOKE.InkAnnotation_BorderStyleDashPattern_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (DoubleVector vec = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<double>(vec);
      }
    } 
    set {
      // A null value is sent as a zero vector pointer; otherwise the doubles are copied into a new
      // DoubleVector first.
      PDFLPINVOKE.InkAnnotation_BorderStyleDashPattern_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

}
}
