namespace Dalrifen.PDFL {

/// <summary>
/// Wraps a native CalGray color space as a ColorSpace. The base holds the upcast pointer and the
/// shared owner flag, and this class holds the pointer of its own type.
/// </summary>
public class CalGrayColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal CalGrayColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CalGrayColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CalGrayColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletion goes through the CalGray type after the shared flag is cleared. The base's Dispose
  /// then sees no ownership and only resets its pointer.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CalGrayColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static CalGrayColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (CalGrayColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor takes ownership from rhs. Here only rhs's own pointer is copied, or a
  /// zero handle is used when rhs is null.
  /// </summary>
  internal CalGrayColorSpace(CalGrayColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
