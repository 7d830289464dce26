/*
 * Wraps a native polygon annotation as a subtype of Annotation. It keeps the original pointer for
 * itself and gives the base an upcast one. Disposal deletes through the PolygonAnnotation entry
 * point when owned and then calls base.Dispose.
 */
namespace Dalrifen.PDFL {

public class PolygonAnnotation : Annotation {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// PolygonAnnotation_SWIGUpcast converts the pointer for the base, and swigCPtr keeps the
  /// unconverted one.
  /// </summary>
  internal PolygonAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PolygonAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PolygonAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          // swigCMemOwn belongs to the base, and it is false by the time base.Dispose runs below.
          PDFLPINVOKE.delete_PolygonAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PolygonAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PolygonAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Ownership moves in the base constructor. Here the handle is only copied, or zeroed for a null
  /// rhs.
  /// </summary>
  internal PolygonAnnotation(PolygonAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
