/*
 * Wraps a native segment as a subtype of Segment. It keeps the original pointer in swigCPtr and
 * gives an upcast pointer to the base. Disposal deletes through the RectSegment entry point when
 * owned and then calls base.Dispose.
 */
namespace Dalrifen.PDFL {

public class RectSegment : Segment {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// RectSegment_SWIGUpcast supplies the base's pointer, and swigCPtr holds the unconverted one.
  /// </summary>
  internal RectSegment(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.RectSegment_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(RectSegment obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          // Uses the inherited swigCMemOwn, which is cleared first so base.Dispose sees it as
          // false.
          PDFLPINVOKE.delete_RectSegment(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static RectSegment ConstructorRetrieve(global::System.IntPtr ignored) {
    return (RectSegment)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor moves ownership, and here only the handle is copied, or zeroed when rhs
  /// is null.
  /// </summary>
  internal RectSegment(RectSegment rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
