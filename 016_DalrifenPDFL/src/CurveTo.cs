/*
 * Wraps a native curve segment as a Segment subclass that keeps its own pointer beside the upcast
 * one held by the base.
 */
namespace Dalrifen.PDFL {

public class CurveTo : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer converted by CurveTo_SWIGUpcast, while swigCPtr keeps the
  /// unconverted one.
  /// </summary>
  internal CurveTo(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CurveTo_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CurveTo obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes through the derived pointer when owned, clearing the inherited swigCMemOwn first, so
  /// base.Dispose then finds ownership already false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CurveTo(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static CurveTo ConstructorRetrieve(global::System.IntPtr ignored) {
    return (CurveTo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal CurveTo(CurveTo rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    // Ownership is handled by the base constructor; this line only copies rhs's pointer, or a zero
    // handle for null.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
