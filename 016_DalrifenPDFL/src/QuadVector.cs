/*
 * Wraps a native list of Quad items. It can be created empty or from a sequence, and it supports
 * Add, Count and index reads. After each native call, any pending exception is rethrown.
 * Enumeration walks the indexer from zero up to Count, and the native list is freed on disposal
 * only if owned.
 */
namespace Dalrifen.PDFL {

internal class QuadVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<Quad> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal QuadVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(QuadVector obj) {
    // Null maps to a zero handle.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~QuadVector() {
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
          // Reached only when owning, and the flag was cleared one line earlier so the delete runs
          // at most once.
          PDFLPINVOKE.delete_QuadVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Lazily fetches one item per step, re-reading Count each time.
  /// </summary>
  global::System.Collections.Generic.IEnumerator<Quad> global::System.Collections.Generic.IEnumerable<Quad>.GetEnumerator() {
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<Quad>)this).GetEnumerator();
  }

  /// <summary>
  /// The parameterless constructor runs first and creates the owned native list. Items are cast to
  /// Quad as they are enumerated and appended in order.
  /// </summary>
  public QuadVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (Quad element in c) {
      this.Add(element);
    }
  }

  public QuadVector() : this(PDFLPINVOKE.new_QuadVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.QuadVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public Quad this[int index] {
    get {
      // getitem leaves its result with SWIGObjectFactory. Retrieve picks it up, and the pending
      // exception is checked after the cast.
      PDFLPINVOKE.QuadVector_getitem(swigCPtr, index);
      Quad ret = (Quad)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public void Add(Quad x) {
    // Quad.getCPtr turns a null item into a zero handle.
    PDFLPINVOKE.QuadVector_Add(swigCPtr, Quad.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
