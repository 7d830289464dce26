/*
 * Wraps a native output nozzle with the same ownership rules as the input side. The wrapper that
 * holds the owner flag deletes the native object once, when it is disposed or finalized.
 */
namespace Dalrifen.PDFL {

public class BaseOutputNozzle : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// Shared with subclasses. It starts as the cMemoryOwn passed in, and it is cleared before the
  /// native delete.
  /// </summary>
  protected bool swigCMemOwn;

  internal BaseOutputNozzle(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(BaseOutputNozzle obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~BaseOutputNozzle() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Guarded by a lock on this, so the owner flag and the handle change together. A call on an
  /// already zeroed handle returns without any native call.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_BaseOutputNozzle(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static BaseOutputNozzle ConstructorRetrieve(global::System.IntPtr ignored) {
    return (BaseOutputNozzle)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Moves ownership instead of copying the object. If rhs owned the native nozzle, this wrapper
  /// owns it now and rhs will no longer delete it.
  /// </summary>
  internal BaseOutputNozzle(BaseOutputNozzle rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  internal enum InternalConstruct {
    Signifier
  }

}

}
