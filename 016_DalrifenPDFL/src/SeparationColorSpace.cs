/*
 * A ColorSpace subtype that keeps two handles to one native object. The base receives the pointer
 * converted by SeparationColorSpace_SWIGUpcast, while swigCPtr here keeps the unconverted pointer
 * for calls at this level. Disposal releases this level first and then calls the base Dispose
 * inside the same lock.
 */
namespace Dalrifen.PDFL {

public class SeparationColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal SeparationColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.SeparationColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(SeparationColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // swigCMemOwn is the field inherited from ColorSpace, so setting it false here is what the
        // base Dispose reads afterward.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_SeparationColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static SeparationColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (SeparationColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal SeparationColorSpace(SeparationColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    // Only this level's handle is set; swigCMemOwn is not touched here, only by the base
    // constructor call above.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
