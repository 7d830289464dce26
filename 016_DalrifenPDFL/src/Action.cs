/*
 * Wraps one native action object behind a HandleRef and an owner flag, and sends each read through
 * PDFLPINVOKE. The native object is deleted at most once, from Dispose or the finalizer, and only
 * while this wrapper owns it. After each native call a pending native exception is rethrown before
 * any value is returned.
 */
namespace Dalrifen.PDFL {

public class Action : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Action(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    // HandleRef ties the pointer to this wrapper, so the wrapper cannot be collected while a
    // native call is still using the pointer.
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Action obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Action() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Runs under a lock on this. The owner flag is cleared before the delete and the handle is
  /// zeroed afterwards, so a second Dispose does nothing. disposing is not used here.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Action(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The argument is ignored. The object comes from the object factory, and the cast throws
  /// InvalidCastException if the factory holds a different type.
  /// </summary>
  internal static Action ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Action)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal Action(Action rhs, InternalConstruct signifier) {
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

  public string Subtype {
    get {
      string ret = PDFLPINVOKE.Action_Subtype_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public PDFDict PDFDict {
    get {
      // The native getter returns nothing. The dictionary comes back through the object factory,
      // which the next line reads before the exception check.
      PDFLPINVOKE.Action_PDFDict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
