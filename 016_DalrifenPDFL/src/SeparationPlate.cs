/*
 * Manages a native pointer for a separation plate and deletes it only if the wrapper owns it.
 * getCPtr supplies the handle for native calls. Dispose(bool) is the single release path, shared
 * by the finalizer and the public Dispose. ConstructorRetrieve and the transfer constructor let
 * other code obtain wrappers from the object factory or from an existing wrapper.
 */
namespace Dalrifen.PDFL {

public class SeparationPlate : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal SeparationPlate(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(SeparationPlate obj) {
    // Returning a zero handle for null lets native calls receive a null pointer instead of the
    // wrapper throwing.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~SeparationPlate() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      // A zero handle means this wrapper is already released or never held a pointer, so nothing
      // is done.
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_SeparationPlate(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static SeparationPlate ConstructorRetrieve(global::System.IntPtr ignored) {
    return (SeparationPlate)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal SeparationPlate(SeparationPlate rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    // rhs keeps its handle but not ownership. Disposing it later zeroes that handle without
    // running the delete call, leaving the pointer alive for this wrapper.
    rhs.swigCMemOwn = false;
  }

  internal enum InternalConstruct {
    Signifier
  }

}

}
