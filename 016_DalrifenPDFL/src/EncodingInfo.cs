/*
 * Wraps a native encoding record behind a handle and exposes its encoding name and a copied list
 * of its character names. Instances are adopted through ConstructorRetrieve and the
 * ownership-transfer constructor, which move the native pointer and the duty to delete it into
 * this object. After every native call, any exception the native side left pending is rethrown
 * here, and Dispose deletes the native object only while this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class EncodingInfo : IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal EncodingInfo(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(EncodingInfo obj) {
    // A null wrapper maps to a zero handle, so native calls receive a null pointer and no
    // NullReferenceException is raised here.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~EncodingInfo() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          // DisposeChildren can rethrow a pending native exception, so it runs only on an explicit
          // Dispose and never from the finalizer.
          if(disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_EncodingInfo(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }
  internal static EncodingInfo ConstructorRetrieve(global::System.IntPtr ignored) {
    global::System.Object o = PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return (EncodingInfo)o;
  }

  internal enum InternalConstruct {
    Signifier
  }

  internal EncodingInfo(EncodingInfo rhs, InternalConstruct signifier) {
    if (rhs == null)
    { swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero); swigCMemOwn = false; return; }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    // The source keeps its handle but gives up the delete duty. When it is disposed or collected
    // it only clears that handle, so the native object is deleted once, by this wrapper.
    rhs.swigCMemOwn = false;
  }

  public global::System.Collections.Generic.IList<string> CharNames {
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.EncodingInfo_CharNames_get(swigCPtr);
      if (cPtr == global::System.IntPtr.Zero)
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        else return null;
      // The vector wrapper is created with the ownership flag false, unlike the true used by the
      // double-list getters. Only the List copy is returned, so edits to it never reach the native
      // encoding.
      using (StringVector csValueList = new StringVector(cPtr, false)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        global::System.Collections.Generic.List<string> sValueList = new global::System.Collections.Generic.List<string>(csValueList);
        return sValueList;
      }
    }
  }

  public string EncodingName {
    get {
      string ret = PDFLPINVOKE.EncodingInfo_EncodingName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  private void DisposeChildren() {
    PDFLPINVOKE.EncodingInfo_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
}

}
