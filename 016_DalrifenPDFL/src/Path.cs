/*
 * Wraps a native path object as a subtype of Element. Path keeps its own pointer in swigCPtr,
 * while the base holds an upcast one. Disposal deletes through the Path entry point when owned and
 * then hands off to base.Dispose. GraphicState reads a value from native code through the object
 * factory.
 */
namespace Dalrifen.PDFL {

public class Path : Element {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer converted by Path_SWIGUpcast, while swigCPtr keeps the original
  /// pointer for Path calls.
  /// </summary>
  internal Path(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Path_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Path obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // swigCMemOwn is the inherited flag, and clearing it here means base.Dispose below sees it
        // as false.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Path(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      // Runs whether or not this handle was already zero, so the base's part is released even on a
      // repeat call.
      base.Dispose(disposing);
    }
  }

  internal static Path ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Path)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor deals with rhs and ownership. This constructor only copies rhs's handle,
  /// or zeroes it when rhs is null.
  /// </summary>
  internal Path(Path rhs, Element.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public GraphicState GraphicState {
    get {
      // The value comes back through SWIGObjectFactory.Retrieve rather than as a return value, and
      // the pending exception is checked after the cast.
      PDFLPINVOKE.Path_GraphicState_get(swigCPtr);
      GraphicState ret = (GraphicState)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
