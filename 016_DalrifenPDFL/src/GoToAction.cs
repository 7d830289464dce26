/*
 * Exposes a native action that moves the view to a destination, built either from a
 * ViewDestination or from a document and a destination name. Each public constructor calls the
 * native constructor, takes the object from PDFLPINVOKE.SWIGObjectFactory.Retrieve and adopts its
 * handle through the InternalConstruct constructor. Disposal deletes this level's native object
 * when owned, then hands off to Action's Dispose.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

/**
 * GoToAction Class.
 *
 * Represents an action that changes the view to another destination in the document.
 */
public class GoToAction : Action {
  /// <summary>
  /// Handle to the native object seen as this class; the base class holds the upcast handle.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// Gives Action the upcast pointer and keeps the original pointer for this class's own native
  /// calls.
  /// </summary>
  internal GoToAction(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.GoToAction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(GoToAction obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_GoToAction(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      // Base disposal runs under the same lock, after this level's handle has been cleared.
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// Ignores its argument. The native constructor call passed in runs first, and the wrapper comes
  /// from the object factory.
  /// </summary>
  internal static GoToAction ConstructorRetrieve(global::System.IntPtr ignored) {
    return (GoToAction)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
  }

  /// <summary>
  /// Adopts the native handle of rhs; a null rhs leaves a zero handle.
  /// </summary>
  internal GoToAction(GoToAction rhs, Action.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  public GoToAction(ViewDestination dest) : this(ConstructorRetrieve(PDFLPINVOKE.new_GoToAction__SWIG_0(ViewDestination.getCPtr(dest))), new Action.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public GoToAction(Document doc, string namedDestination) : this(ConstructorRetrieve(PDFLPINVOKE.new_GoToAction__SWIG_1(Document.getCPtr(doc), namedDestination)), new Action.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.GoToAction_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public ViewDestination Destination { 
    set {
      PDFLPINVOKE.GoToAction_Destination_set(swigCPtr, ViewDestination.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The getter ignores this call's result and takes the ViewDestination from the object
      // factory.
      PDFLPINVOKE.GoToAction_Destination_get(swigCPtr);
      ViewDestination ret = (ViewDestination)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
