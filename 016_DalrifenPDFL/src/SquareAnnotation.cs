/*
 * Wraps a native square annotation on a Page as a subclass of Annotation, keeping its own handle
 * alongside the upcast handle held by the base. Construction, properties and GenerateAppearance
 * each call a native entry point and then rethrow any exception the native side left pending.
 * Disposal deletes through the square-specific entry point first and then runs Annotation's own
 * dispose logic.
 */
namespace Dalrifen.PDFL {

public class SquareAnnotation : Annotation {
  /// <summary>
  /// Pointer to the native object typed as a square annotation; the base class holds the upcast
  /// pointer.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer converted by SquareAnnotation_SWIGUpcast, while this class keeps
  /// the unconverted one for its own calls.
  /// </summary>
  internal SquareAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.SquareAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(SquareAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        // swigCMemOwn is the base class's flag, shared with Annotation.
        if(swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // Clearing the shared flag before the delete means base.Dispose below finds it false and
          // does not delete the same object a second time.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_SquareAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      // Runs whether or not this wrapper owned the object, so Annotation's dispose logic executes
      // in every case.
      base.Dispose(disposing);
    }
  }

  internal static SquareAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (SquareAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Ownership handling is left to the Annotation constructor. This one only copies rhs's pointer,
  /// or uses a zero handle when rhs is null.
  /// </summary>
  internal SquareAnnotation(SquareAnnotation rhs, InternalConstruct signifier) : base((Annotation)rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  public SquareAnnotation(Page page, Rect initialRect) : this(ConstructorRetrieve(PDFLPINVOKE.new_SquareAnnotation__SWIG_0(Page.getCPtr(page), Dalrifen.PDFL.Rect.getCPtr(initialRect))), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// addAfter is passed straight to the native constructor; the overload without it calls a
  /// different native entry point.
  /// </summary>
  public SquareAnnotation(Page page, Rect initialRect, int addAfter) : this(ConstructorRetrieve(PDFLPINVOKE.new_SquareAnnotation__SWIG_1(Page.getCPtr(page), Dalrifen.PDFL.Rect.getCPtr(initialRect), addAfter)), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The returned pointer is not used; the Form comes from SWIGObjectFactory.
  /// </summary>
  public override Form GenerateAppearance() {
    global::System.IntPtr cPtr = PDFLPINVOKE.SquareAnnotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.SquareAnnotation_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public double BorderStyleWidth {
    set {
      PDFLPINVOKE.SquareAnnotation_BorderStyleWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.SquareAnnotation_BorderStyleWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string BorderStyle {
    set {
      PDFLPINVOKE.SquareAnnotation_BorderStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.SquareAnnotation_BorderStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public System.Collections.Generic.IList<double> BorderStyleDashPattern {
    set {
      // A null list sends a null pointer; otherwise the values are wrapped in a new DoubleVector
      // for the call.
      PDFLPINVOKE.SquareAnnotation_BorderStyleDashPattern_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // A zero pointer yields null. Otherwise the vector is wrapped as owned, copied into a new
      // List<double> and disposed by the using block. Edits to the returned list therefore do not
      // reach the annotation unless the list is assigned back.
      global::System.IntPtr cPtr = PDFLPINVOKE.SquareAnnotation_BorderStyleDashPattern_get(swigCPtr);
      using (DoubleVector vector_ptr = (cPtr == global::System.IntPtr.Zero) ? null : new DoubleVector(cPtr, true)) {
  if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  return (vector_ptr == null) ? null : new System.Collections.Generic.List<double>(vector_ptr); 
}
    } 
  }

}

}
