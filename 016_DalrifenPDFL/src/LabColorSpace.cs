/*
 * Wraps a native Lab color space as a ColorSpace. The constructor gives the base class the upcast
 * pointer and keeps the derived pointer for itself. Disposal deletes through the derived type
 * before base.Dispose runs.
 */
namespace Dalrifen.PDFL {

public class LabColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal LabColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.LabColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(LabColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // swigCMemOwn is the flag inherited from ColorSpace. Clearing it here, before base.Dispose
        // runs, means the base sees the object as no longer owned.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LabColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static LabColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (LabColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal LabColorSpace(LabColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
