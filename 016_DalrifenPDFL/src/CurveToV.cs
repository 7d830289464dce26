/*
 * Wraps a native CurveToV segment, pairing its own native pointer with the upcast Segment pointer
 * held by the base.
 */
namespace Dalrifen.PDFL {

public class CurveToV : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// CurveToV_SWIGUpcast converts cPtr for the Segment base; the unconverted cPtr stays in this
  /// class's swigCPtr.
  /// </summary>
  internal CurveToV(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CurveToV_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CurveToV obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Runs under a lock: when owned, swigCMemOwn is cleared and delete_CurveToV called before
  /// base.Dispose, which then sees ownership as false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CurveToV(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static CurveToV ConstructorRetrieve(global::System.IntPtr ignored) {
    return (CurveToV)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal CurveToV(CurveToV rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    // A null rhs leaves a zero handle; otherwise this wrapper refers to the same native pointer as
    // rhs.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
