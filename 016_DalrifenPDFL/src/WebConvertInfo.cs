/*
 * Wraps a native WebConvertInfo object, reached through a handle and PDFLPINVOKE calls. The public
 * constructors create the native object, then take the wrapper that SWIGObjectFactory.Retrieve
 * returns and copy its handle and ownership. Every native call is followed by a check for a
 * pending native exception, which is rethrown in managed code. Dispose or the finalizer deletes
 * the native object only if this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

/**
 * Class containing information about a WebConvert operation
 */
public partial class WebConvertInfo : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  /// <summary>
  /// cMemoryOwn decides whether Dispose deletes the native object behind cPtr.
  /// </summary>
  internal WebConvertInfo(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(WebConvertInfo obj) {
    // A null wrapper is passed to native calls as a zero handle.
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~WebConvertInfo() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        // DisposeChildren runs only on an explicit Dispose, because during finalization other
        // managed objects may already be gone.
        if (swigCMemOwn) {
          if(disposing) { DisposeChildren(); }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_WebConvertInfo(swigCPtr);
        }
        // With the handle zeroed, a second Dispose or the finalizer does nothing.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static WebConvertInfo ConstructorRetrieve(IntPtr ignored) {
    // The pointer argument is not used; the wrapper comes from the factory.
    return (WebConvertInfo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  internal WebConvertInfo(WebConvertInfo rhs, InternalConstruct signifier) {
    if (rhs == null) {
       swigCPtr = new HandleRef(null, IntPtr.Zero);
       swigCMemOwn = false;
    } else {
      // Ownership moves to this wrapper and rhs's flag is cleared, so the native object is deleted
      // once.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  public WebConvertInfo() : this(ConstructorRetrieve(PDFLPINVOKE.new_WebConvertInfo__SWIG_0()), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public WebConvertInfo(WebConvertInfo arg0) : this(ConstructorRetrieve(PDFLPINVOKE.new_WebConvertInfo__SWIG_1(WebConvertInfo.getCPtr(arg0))), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public bool Populate() {
    bool ret = PDFLPINVOKE.WebConvertInfo_Populate(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.WebConvertInfo_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// PageCount is the only property here with a setter.
  /// </summary>
  public int PageCount {
    set {
      PDFLPINVOKE.WebConvertInfo_PageCount_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.WebConvertInfo_PageCount_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int ConversionTimeMs { 
    get {
      int ret = PDFLPINVOKE.WebConvertInfo_ConversionTimeMs_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string Title { 
    get {
      string ret = PDFLPINVOKE.WebConvertInfo_Title_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string SourceUrl { 
    get {
      string ret = PDFLPINVOKE.WebConvertInfo_SourceUrl_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
}
}
