/*
 * A Pattern subtype that stores its own handle alongside the base's. The base gets the pointer
 * produced by ShadingPattern_SWIGUpcast. Disposal runs this level's delete call when owning,
 * zeroes this handle, and then calls the base Dispose while still holding the lock.
 */
namespace Dalrifen.PDFL {

public class ShadingPattern : Pattern {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal ShadingPattern(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.ShadingPattern_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ShadingPattern obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // The flag read and cleared here is the one declared in Pattern, so the base Dispose that
        // follows sees it as false.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ShadingPattern(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static ShadingPattern ConstructorRetrieve(global::System.IntPtr ignored) {
    return (ShadingPattern)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal ShadingPattern(ShadingPattern rhs, Pattern.InternalConstruct signifier) : base(rhs, signifier) {
    // The base constructor is given rhs and the signifier; this line only copies rhs's pointer
    // into this level's handle, or zero when rhs is null.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
