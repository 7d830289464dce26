/*
 * Wraps a native text-finder configuration object behind a handle, exposing one boolean setting
 * and deleting the native object on Dispose or finalization. The public constructor creates the
 * native object, takes the managed wrapper that the object factory returns, and adopts its handle
 * and ownership through the internal transfer constructor. After each native call, any exception
 * the native side left pending is rethrown.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public partial class DocTextFinderConfig : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal DocTextFinderConfig(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(DocTextFinderConfig obj) {
    // A null wrapper maps to a zero handle, so native calls receive a null pointer.
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinderConfig() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Native memory is freed only when this wrapper owns it, and children are disposed only on an
  /// explicit Dispose, not from the finalizer. Zeroing the handle makes later calls do nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
              DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DocTextFinderConfig(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static DocTextFinderConfig ConstructorRetrieve(IntPtr ignored) {
    return (DocTextFinderConfig)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves the handle and ownership from rhs and leaves rhs non-owning, so only this instance
  /// deletes the native object. A null rhs gives an empty, non-owning wrapper.
  /// </summary>
  internal DocTextFinderConfig(DocTextFinderConfig rhs, InternalConstruct signifier) {
      if (rhs == null) {
        swigCPtr = new HandleRef(null, IntPtr.Zero);
        swigCMemOwn = false;
      } else {
        swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
        swigCMemOwn = rhs.swigCMemOwn;
        rhs.swigCMemOwn = false;
      }
  }

  public bool PreserveLineBreaks {
    set {
      PDFLPINVOKE.DocTextFinderConfig_PreserveLineBreaks_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.DocTextFinderConfig_PreserveLineBreaks_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  private void DisposeChildren() {
    PDFLPINVOKE.DocTextFinderConfig_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// ConstructorRetrieve ignores the new native pointer and uses the object the factory returns.
  /// </summary>
  public DocTextFinderConfig() : this(ConstructorRetrieve(PDFLPINVOKE.new_DocTextFinderConfig()), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
