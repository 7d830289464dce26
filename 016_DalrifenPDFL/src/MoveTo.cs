/*
 * Wraps a native MoveTo segment as a Segment. The constructor gives the base the pointer from
 * MoveTo_SWIGUpcast and keeps the original pointer for delete_MoveTo.
 */
namespace Dalrifen.PDFL {

public class MoveTo : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal MoveTo(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.MoveTo_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(MoveTo obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// The inherited flag is cleared before base.Dispose runs, so the base sees the object as not
  /// owned. base.Dispose runs whether or not this layer's handle was already zero.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_MoveTo(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static MoveTo ConstructorRetrieve(global::System.IntPtr ignored) {
    return (MoveTo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// A null rhs leaves this layer with a zero handle.
  /// </summary>
  internal MoveTo(MoveTo rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
