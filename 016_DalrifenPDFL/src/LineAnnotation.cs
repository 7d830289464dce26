/*
 * Wraps a native line annotation as an Annotation. The base class holds the upcast pointer and
 * this class keeps its own pointer. Disposal deletes through the derived type and then calls
 * base.Dispose.
 */
namespace Dalrifen.PDFL {

public class LineAnnotation : Annotation {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal LineAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.LineAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(LineAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LineAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static LineAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (LineAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor runs first with the same rhs. This body copies only rhs's derived handle,
  /// or a zero handle when rhs is null, and ownership is left as the base constructor set it.
  /// </summary>
  internal LineAnnotation(LineAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
