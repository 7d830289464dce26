/*
 * Wraps a native list of PageRange items behind a handle, so managed code can build one empty or
 * from any sequence, append items, read its size and fetch items by index. After each PDFLPINVOKE
 * call, any exception the native side left pending is rethrown. Enumeration is built only from
 * Count and the indexer. Disposal frees the native list only while swigCMemOwn is set.
 */
namespace Dalrifen.PDFL {

internal class PageRangeVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<PageRange> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal PageRangeVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper maps to a zero handle, so it can still be passed into native calls.
  /// </summary>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PageRangeVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PageRangeVector() {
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
          // The flag is cleared before the delete. If the delete throws and the handle is left
          // set, a later Dispose or finalizer run skips the delete.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PageRangeVector(swigCPtr);
        }
        // Zeroing the handle turns repeat Dispose calls into no-ops.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Builds on the empty owned list from the parameterless constructor and appends items in order.
  /// Each item of c is cast to PageRange, so an item of another type throws InvalidCastException.
  /// </summary>
  public PageRangeVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (PageRange element in c) {
      this.Add(element);
    }
  }

  public PageRangeVector() : this(PDFLPINVOKE.new_PageRangeVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Count is re-read before every step and each item is fetched through the indexer, so each step
  /// makes native calls and sees items appended during the loop.
  /// </summary>
  global::System.Collections.Generic.IEnumerator<PageRange> global::System.Collections.Generic.IEnumerable<PageRange>.GetEnumerator() {
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<PageRange>)this).GetEnumerator();
  }

  public void Add(PageRange x) {
    PDFLPINVOKE.PageRangeVector_Add(swigCPtr, PageRange.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.PageRangeVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public PageRange this[int index] {
    get {
      // The native getter returns nothing. The item arrives through SWIGObjectFactory.Retrieve,
      // and the pending-exception check comes after the cast.
      PDFLPINVOKE.PageRangeVector_getitem(swigCPtr, index);
      PageRange ret = (PageRange)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
