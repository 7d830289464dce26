/*
 * Wraps a native list of Point items. It offers creation empty or from a sequence, Add, Count and
 * an index getter, and each native call is followed by a pending-exception rethrow. Enumeration
 * loops over the indexer up to Count. Dispose frees the list only while this wrapper owns it.
 */
namespace Dalrifen.PDFL {

internal class PointVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<Point> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal PointVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PointVector obj) {
    // Null becomes a zero handle so it can be passed to native calls.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PointVector() {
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
          // Clearing ownership before the delete means a failed delete is not retried by a later
          // Dispose.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PointVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Count is read again on every step, and each item is a separate native getitem call.
  /// </summary>
  global::System.Collections.Generic.IEnumerator<Point> global::System.Collections.Generic.IEnumerable<Point>.GetEnumerator() {
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<Point>)this).GetEnumerator();
  }

  /// <summary>
  /// Calls the parameterless constructor first, so a native list exists before items are added.
  /// Every item of c must be a Point, or the foreach cast throws.
  /// </summary>
  public PointVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (Point element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// The new native list is owned by this wrapper.
  /// </summary>
  public PointVector() : this(PDFLPINVOKE.new_PointVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.PointVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public Point this[int index] {
    get {
      // The result is not returned by this call. It is taken from SWIGObjectFactory.Retrieve and
      // cast to Point before the exception check.
      PDFLPINVOKE.PointVector_getitem(swigCPtr, index);
      Point ret = (Point)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public void Add(Point x) {
    // A null Point is passed as a zero handle.
    PDFLPINVOKE.PointVector_Add(swigCPtr, Point.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
