/*
 * Wraps a native highlight annotation in a managed object that holds its native handle. Each
 * public constructor runs the native constructor and takes the wrapper that
 * PDFLPINVOKE.SWIGObjectFactory returns. It then copies that wrapper's handle into the new
 * instance through the InternalConstruct constructor. Every later call passes swigCPtr to a native
 * function and rethrows any exception the native side left pending. Dispose frees the native
 * object only when this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class HighlightAnnotation : TextMarkupAnnotation {
  /// <summary>
  /// Holds the pointer as a HighlightAnnotation; the base constructor receives the pointer
  /// converted by HighlightAnnotation_SWIGUpcast instead.
  /// </summary>
  private HandleRef swigCPtr;

  internal HighlightAnnotation(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.HighlightAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(HighlightAnnotation obj) {
    // A null wrapper maps to a zero handle, so null can be passed straight through to native
    // functions.
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(Boolean disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {
          // Children are released only when disposing is true, so the finalizer path skips this
          // native call.
          if(disposing)
            DisposeChildren();
          // Ownership is cleared before the delete, and the handle is zeroed below, so a repeated
          // Dispose finds a zero handle and deletes nothing. A non-owning wrapper just drops its
          // pointer.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_HighlightAnnotation(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static HighlightAnnotation ConstructorRetrieve(IntPtr ignored) {
    // The argument is ignored. Passing the native constructor call as the argument makes that call
    // run first, and the factory then returns the wrapper built for it.
    HighlightAnnotation ret = (HighlightAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return ret;
  }

  
  internal HighlightAnnotation(HighlightAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      // The new instance shares rhs's native handle rather than creating a native object of its
      // own.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// The quad list is copied into a new QuadVector before being handed to the native constructor.
  /// </summary>
  public HighlightAnnotation(Page page, System.Collections.Generic.IList<Quad> quadList) : this(ConstructorRetrieve(PDFLPINVOKE.new_HighlightAnnotation__SWIG_0(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(quadList)))), default(Annotation.InternalConstruct)) {
    // The pending native error is checked only after the whole constructor chain has run, so the
    // exception comes from an already built instance.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public HighlightAnnotation(Page page, int addAfter, System.Collections.Generic.IList<Quad> quadList) : this(ConstructorRetrieve(PDFLPINVOKE.new_HighlightAnnotation__SWIG_1(Page.getCPtr(page), addAfter, QuadVector.getCPtr(new QuadVector(quadList)))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

/** Generates the appearance of an Annotation
@return the Form object that holds the appearance of the Annotation */
  public override Form GenerateAppearance() {
    // The native call returns nothing here; its result is collected from the object factory on the
    // next line.
    PDFLPINVOKE.HighlightAnnotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.HighlightAnnotation_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
}
}
