namespace Dalrifen.PDFL {

/// <summary>
/// Wraps a native CalRGB color space over the ColorSpace wrapper. Two handles point at one native
/// object, the upcast one in the base and the typed one here, with a single owner flag.
/// </summary>
public class CalRGBColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal CalRGBColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.CalRGBColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CalRGBColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Clearing the shared flag first means the object is deleted once through this type.
  /// base.Dispose then only zeroes the upcast handle, and re-entering the lock on this is allowed.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CalRGBColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static CalRGBColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (CalRGBColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Ownership moves inside the base constructor. This line mirrors rhs's typed pointer so both
  /// handles point at the same native object.
  /// </summary>
  internal CalRGBColorSpace(CalRGBColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
