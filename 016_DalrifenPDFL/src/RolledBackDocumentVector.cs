/*
 * Wraps a native pointer in a disposable handle whose lifetime depends on an ownership flag. The
 * constructor records the pointer and the flag, and getCPtr hands the handle to native calls.
 * Dispose, reached directly or from the finalizer, runs the delete call only when this wrapper
 * owns the pointer.
 */
namespace Dalrifen.PDFL {

internal class RolledBackDocumentVector : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal RolledBackDocumentVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper maps to a zero handle rather than throwing, so callers can pass null straight
  /// through to native code.
  /// </summary>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(RolledBackDocumentVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~RolledBackDocumentVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_RolledBackDocumentVector(swigCPtr);
        }
        // Zeroing the handle makes every later Dispose, including the finalizer's, skip the whole
        // block.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

}

}
