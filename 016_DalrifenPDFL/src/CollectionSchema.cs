/*
 * Wraps a native collection schema whose fields can be added, removed, counted and looked up by
 * name or by index. Lookups return the field through SWIGObjectFactory. After each field
 * operation, any pending native exception is thrown. Ownership moves through the internal copy
 * constructor and is released once by Dispose.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class CollectionSchema : global::System.IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal CollectionSchema(nint cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(CollectionSchema obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~CollectionSchema() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Ownership is cleared before delete_CollectionSchema and the handle is zeroed afterwards, so a
  /// second call finds a zero handle and returns.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CollectionSchema(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static CollectionSchema ConstructorRetrieve(global::System.IntPtr ignored) { return (CollectionSchema)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves the handle and ownership from rhs; rhs stops owning, and a null rhs gives a zero handle
  /// with no ownership.
  /// </summary>
  internal CollectionSchema(CollectionSchema rhs, CollectionSchema.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  public void AddField(CollectionSchemaField field) {
    PDFLPINVOKE.CollectionSchema_AddField(swigCPtr, CollectionSchemaField.getCPtr(field));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveField(CollectionSchemaField field) {
    PDFLPINVOKE.CollectionSchema_RemoveField(swigCPtr, CollectionSchemaField.getCPtr(field));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native lookup stores its result in SWIGObjectFactory; the pending-exception check comes
  /// after the retrieval.
  /// </summary>
  public CollectionSchemaField GetField(string name) {
    PDFLPINVOKE.CollectionSchema_GetField__SWIG_0(swigCPtr, name);
    CollectionSchemaField ret = (CollectionSchemaField)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Index-based overload of GetField with its own native entry.
  /// </summary>
  public CollectionSchemaField GetField(int idx) {
    PDFLPINVOKE.CollectionSchema_GetField__SWIG_1(swigCPtr, idx);
    CollectionSchemaField ret = (CollectionSchemaField)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.CollectionSchema_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int FieldsNumber {
    get {
      // Read from the native schema on every access; no value is cached here.
      int ret = PDFLPINVOKE.CollectionSchema_FieldsNumber_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
