/*
 * Wraps a native text finder as a disposable handle whose native object is deleted, on Dispose or
 * on finalization, only when this wrapper owns it.
 */
namespace Dalrifen.PDFL {

public class DocTextFinder : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal DocTextFinder(global::System.IntPtr cPtr, bool cMemoryOwn) {
    // cMemoryOwn decides whether Dispose calls delete_DocTextFinder; when it is false, this
    // wrapper never deletes the object.
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(DocTextFinder obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinder() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    // Dispose has already run, so the finalizer would only repeat a call that now does nothing.
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DocTextFinder(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static DocTextFinder ConstructorRetrieve(global::System.IntPtr ignored) {
    return (DocTextFinder)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Moves rhs's pointer and ownership here and leaves rhs unowned, so the two wrappers never both
  /// delete the native object; a null rhs gives an empty, unowned wrapper.
  /// </summary>
  internal DocTextFinder(DocTextFinder rhs, InternalConstruct signifier) {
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
