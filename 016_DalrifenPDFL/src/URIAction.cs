/*
 * An Action subtype for URI actions with no members beyond construction and disposal. It keeps its
 * own handle to the native object, while the base is built from the pointer produced by
 * URIAction_SWIGUpcast. Dispose releases this level when owning, then calls Action's Dispose under
 * the same lock.
 */
namespace Dalrifen.PDFL {

public class URIAction : Action {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal URIAction(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.URIAction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(URIAction obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // Because swigCMemOwn is inherited from Action, clearing it here also prevents the base
        // disposal from treating the object as owned.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_URIAction(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The factory's current object is cast to URIAction, so it must be one; any other type throws
  /// InvalidCastException.
  /// </summary>
  internal static URIAction ConstructorRetrieve(global::System.IntPtr ignored) {
    return (URIAction)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal URIAction(URIAction rhs, Action.InternalConstruct signifier) : base(rhs, signifier) {
    // swigCMemOwn is not set here, only by the base constructor call above.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
