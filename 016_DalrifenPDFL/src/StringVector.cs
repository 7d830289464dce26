/*
 * Presents a native list of strings as a disposable, enumerable collection. Each read, through
 * Count or the indexer, is a native call followed by a SWIGPendingException check that rethrows
 * any error the native side recorded. The two public constructors create a new native vector and
 * own it. The IEnumerable constructor then fills that vector through Add.
 */
namespace Dalrifen.PDFL {

internal class StringVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<string> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal StringVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(StringVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~StringVector() {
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
          PDFLPINVOKE.delete_StringVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  global::System.Collections.Generic.IEnumerator<string> global::System.Collections.Generic.IEnumerable<string>.GetEnumerator() {
    // Count is a native call made again on every pass. Enumerating a two-element vector makes
    // three Count calls and two indexer calls.
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  /// <summary>
  /// The non-generic enumerator just reuses the generic one, so both walk the vector the same way.
  /// </summary>
  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<string>)this).GetEnumerator();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.StringVector_Count_get(swigCPtr);
      // The check must follow the native call. Otherwise an error recorded by that call would go
      // unreported and ret would be returned as if valid.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public string this[int index] {
    get {
      string ret = PDFLPINVOKE.StringVector_getitem(swigCPtr, index);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// this() runs first, so the native vector exists before the argument is checked.
  /// </summary>
  public StringVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    // The foreach casts each element to string, so a non-string element throws
    // InvalidCastException, and any elements before it stay added.
    foreach (string element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Passing true makes this wrapper the owner, so Dispose runs delete_StringVector on the new
  /// vector.
  /// </summary>
  public StringVector() : this(PDFLPINVOKE.new_StringVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(string x) {
    PDFLPINVOKE.StringVector_Add(swigCPtr, x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
