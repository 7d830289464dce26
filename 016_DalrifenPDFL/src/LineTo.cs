/*
 * Wraps a native LineTo segment as a Segment, with the base holding the upcast pointer and this
 * class its own. It adds no members beyond handle management.
 */
namespace Dalrifen.PDFL {

public class LineTo : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal LineTo(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.LineTo_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(LineTo obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      // After the first disposal this handle is zero, so a repeat call goes straight to
      // base.Dispose. The delete runs only while swigCMemOwn, inherited from Segment, is still
      // set.
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LineTo(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static LineTo ConstructorRetrieve(global::System.IntPtr ignored) {
    return (LineTo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal LineTo(LineTo rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
