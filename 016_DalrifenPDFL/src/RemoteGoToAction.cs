/*
 * Wraps a native action as a subtype of Action. It keeps its own pointer while the base holds an
 * upcast one. Disposal deletes through the RemoteGoToAction entry point when owned, then calls
 * base.Dispose.
 */
namespace Dalrifen.PDFL {

public class RemoteGoToAction : Action {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// RemoteGoToAction_SWIGUpcast converts the pointer given to the base, and swigCPtr keeps the
  /// original.
  /// </summary>
  internal RemoteGoToAction(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.RemoteGoToAction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(RemoteGoToAction obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          // Deletes only while owning. The shared flag is false by the time base.Dispose runs.
          PDFLPINVOKE.delete_RemoteGoToAction(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static RemoteGoToAction ConstructorRetrieve(global::System.IntPtr ignored) {
    return (RemoteGoToAction)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Ownership is handled by the base constructor. This one copies rhs's handle, or uses a zero
  /// handle if rhs is null.
  /// </summary>
  internal RemoteGoToAction(RemoteGoToAction rhs, Action.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
