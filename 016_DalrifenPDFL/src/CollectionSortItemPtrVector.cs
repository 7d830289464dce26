/*
 * Presents a native vector of CollectionSortItem pointers as a managed enumerable. Items are added
 * one at a time through Add, and counting and indexing are native calls. Each indexed read returns
 * whatever object the native side places in the object factory.
 */
namespace Dalrifen.PDFL {

internal class CollectionSortItemPtrVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<CollectionSortItem> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal CollectionSortItemPtrVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(CollectionSortItemPtrVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~CollectionSortItemPtrVector() {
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
          PDFLPINVOKE.delete_CollectionSortItemPtrVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Each element of c is cast to CollectionSortItem, so an element of another type throws
  /// InvalidCastException, while a null element reaches Add as a zero handle. The owned empty
  /// vector already exists if c is null.
  /// </summary>
  public CollectionSortItemPtrVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (CollectionSortItem element in c) {
      this.Add(element);
    }
  }

  public CollectionSortItemPtrVector() : this(PDFLPINVOKE.new_CollectionSortItemPtrVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Count is read again on every step and there is no modification check. Example: with Count 2,
  /// an Add during the first step makes the loop visit three items.
  /// </summary>
  global::System.Collections.Generic.IEnumerator<CollectionSortItem> global::System.Collections.Generic.IEnumerable<CollectionSortItem>.GetEnumerator() {
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<CollectionSortItem>)this).GetEnumerator();
  }

  public void Add(CollectionSortItem x) {
    PDFLPINVOKE.CollectionSortItemPtrVector_Add(swigCPtr, CollectionSortItem.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.CollectionSortItemPtrVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The index is passed to the native side without a managed check. A bad index is reported only
  /// through the pending native exception.
  /// </summary>
  public CollectionSortItem this[int index] {
    get {
      PDFLPINVOKE.CollectionSortItemPtrVector_getitem(swigCPtr, index);
      CollectionSortItem ret = (CollectionSortItem)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
