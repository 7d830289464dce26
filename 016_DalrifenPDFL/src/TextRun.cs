/*
 * Wraps a native text-run pointer and exposes its text through a read-only property. Ownership
 * decides whether disposal, explicit or from the finalizer, runs delete_TextRun. The handle is
 * always zeroed afterward, so later reads pass a zero handle to native code. The transfer
 * constructor hands pointer and ownership to a new wrapper; Text.GetRun obtains instances through
 * the object factory.
 */
namespace Dalrifen.PDFL {

public class TextRun : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal TextRun(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(TextRun obj) {
    // Native calls receive the handle through this helper, so a null TextRun becomes a zero
    // pointer.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~TextRun() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // Clearing the flag first means no path through this method can run delete_TextRun twice.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_TextRun(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static TextRun ConstructorRetrieve(global::System.IntPtr ignored) {
    return (TextRun)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal TextRun(TextRun rhs, InternalConstruct signifier) {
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

  public string Text {
    get {
      // The string is read on each access, not cached, so each read is a native call.
      string ret = PDFLPINVOKE.TextRun_Text_get(swigCPtr);
      // A native failure is recorded rather than thrown across the boundary, and this check turns
      // it into a managed exception before ret is returned.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
