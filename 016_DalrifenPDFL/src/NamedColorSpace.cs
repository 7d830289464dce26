/*
 * Wraps a native named color space as a ColorSpace and adds a public constructor that takes a
 * string and a bool. That constructor asks PDFLPINVOKE to create the object, fetches it from the
 * object factory and takes over its handles through the transfer constructor. It then throws any
 * pending native error.
 */
namespace Dalrifen.PDFL {

public class NamedColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal NamedColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.NamedColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(NamedColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_NamedColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static NamedColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (NamedColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal NamedColorSpace(NamedColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// The native creation call's return value is ignored and ConstructorRetrieve supplies the
  /// object. The pending-error check runs only after both the base and derived handles have been
  /// set.
  /// </summary>
  public NamedColorSpace(string arg0, bool arg1) : this(ConstructorRetrieve(PDFLPINVOKE.new_NamedColorSpace(arg0, arg1)), ColorSpace.InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
