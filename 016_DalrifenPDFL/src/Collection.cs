/*
 * Wraps a native collection and exposes its view mode, its schema and its sort order. An owned
 * handle is deleted once under a lock. The internal copy constructor moves ownership from rhs.
 * Objects returned by native calls are read from SWIGObjectFactory.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class Collection : global::System.IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Collection(nint cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Collection obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~Collection() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Collection(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static Collection ConstructorRetrieve(global::System.IntPtr ignored) { return (Collection)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// The new wrapper takes the handle and ownership of rhs and rhs stops owning, so only one
  /// wrapper deletes the native collection.
  /// </summary>
  internal Collection(Collection rhs, Collection.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// Both enums cross to native code as their int values.
  /// </summary>
  public void ChangeCollectionViewMode(CollectionViewType view, CollectionSplitType split) {
    PDFLPINVOKE.Collection_ChangeCollectionViewMode(swigCPtr, (int)view, (int)split);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Collection_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public CollectionSchema Schema {
    get {
      // The native call leaves the schema in SWIGObjectFactory, which is read immediately after.
      PDFLPINVOKE.Collection_Schema_get(swigCPtr);
      CollectionSchema ret = (CollectionSchema)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public System.Collections.Generic.IList<CollectionSortItem> Sort {
    set {
      // A null list is sent as a null vector; otherwise its items are copied into a new native
      // pointer vector.
      PDFLPINVOKE.Collection_Sort_set(swigCPtr, CollectionSortItemPtrVector.getCPtr(value == null ? null : new CollectionSortItemPtrVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // Returns null for a zero pointer. Otherwise the owned native vector is copied into a new
      // List and freed, so the returned list is a snapshot, and changing it does not alter the
      // sort until it is assigned back.
      global::System.IntPtr cPtr = PDFLPINVOKE.Collection_Sort_get(swigCPtr);
      if (cPtr == global::System.IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (CollectionSortItemPtrVector ret = new CollectionSortItemPtrVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new System.Collections.Generic.List<CollectionSortItem>(ret);
      }
    } 
  }

}

}
