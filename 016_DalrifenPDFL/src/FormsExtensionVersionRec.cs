/*
 * Wraps a native version record with four integer fields: major, minor, sub and release versions.
 * The public constructor calls the native constructor and takes the wrapper that SWIGObjectFactory
 * returns. It then moves that wrapper's handle and ownership into the new object through the
 * InternalConstruct constructor. Each property accessor calls its native getter or setter and then
 * rethrows any exception the native side left pending. Disposal deletes the native record only
 * when this wrapper owns it.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public partial class FormsExtensionVersionRec : IDisposable {
  /// <summary>
  /// Holding the pointer in a HandleRef keeps this wrapper reachable while a native call is using
  /// the pointer; the handle becomes zero after disposal.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper must delete the native record; it is cleared on disposal or when
  /// ownership moves to another wrapper.
  /// </summary>
  protected bool swigCMemOwn;

  internal FormsExtensionVersionRec(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(FormsExtensionVersionRec obj) {
    // A null wrapper reaches native code as a zero pointer.
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~FormsExtensionVersionRec() {
    // Passing false means the finalizer skips DisposeChildren and runs only the native delete.
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      // A zero handle means disposal already happened, so repeated calls do nothing.
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FormsExtensionVersionRec(swigCPtr);
        }
        // The handle is zeroed whether or not this wrapper owned the record, so no later call uses
        // the pointer.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static FormsExtensionVersionRec ConstructorRetrieve(nint ignored) {
    // The argument is ignored, but because of it the native constructor call runs first. The
    // factory's object is then cast to this type, and a cast of any other type throws.
    return (FormsExtensionVersionRec)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  internal enum InternalConstruct {
    Signifier
  }

  internal FormsExtensionVersionRec(FormsExtensionVersionRec rhs, InternalConstruct _) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      // rhs keeps its handle but no longer owns it, so only the new object deletes the native
      // record.
      rhs.swigCMemOwn = false;
    }
  }

  private void DisposeChildren() {
    PDFLPINVOKE.FormsExtensionVersionRec_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public int majorVersion {
    set {
      PDFLPINVOKE.FormsExtensionVersionRec_majorVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FormsExtensionVersionRec_majorVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int minorVersion {
    set {
      PDFLPINVOKE.FormsExtensionVersionRec_minorVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FormsExtensionVersionRec_minorVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int subVersion {
    set {
      PDFLPINVOKE.FormsExtensionVersionRec_subVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FormsExtensionVersionRec_subVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int releaseVersion {
    set {
      PDFLPINVOKE.FormsExtensionVersionRec_releaseVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.FormsExtensionVersionRec_releaseVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// The retrieved wrapper selects the transfer constructor, and default supplies
  /// InternalConstruct.Signifier.
  /// </summary>
  public FormsExtensionVersionRec() : this(ConstructorRetrieve(PDFLPINVOKE.new_FormsExtensionVersionRec()), default) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
