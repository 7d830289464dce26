/*
 * Wraps a native CurveToY segment as a Segment subclass, tracking its own pointer in addition to
 * the base's upcast one.
 */
namespace Dalrifen.PDFL {

public class CurveToY : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// Two handles refer to one native object: the base gets CurveToY_SWIGUpcast(cPtr), and swigCPtr
  /// keeps cPtr itself.
  /// </summary>
  internal CurveToY(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CurveToY_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CurveToY obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Order matters: the derived delete runs and ownership is cleared before base.Dispose, which
  /// then sees swigCMemOwn as false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CurveToY(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static CurveToY ConstructorRetrieve(global::System.IntPtr ignored) {
    return (CurveToY)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal CurveToY(CurveToY rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    // Copies only the pointer, or a zero handle for null; the base constructor is given rhs for
    // everything else.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
