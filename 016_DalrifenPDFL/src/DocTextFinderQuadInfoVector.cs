/*
 * Exposes a native vector of DocTextFinderQuadInfo as a disposable, read-only enumerable. Count
 * and the indexer each make a native call, and enumeration walks indices from 0, reading Count
 * again before every step. Items come from SWIGObjectFactory.Retrieve after the getitem call, not
 * from that call's return value.
 */
namespace Dalrifen.PDFL {

internal class DocTextFinderQuadInfoVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<DocTextFinderQuadInfo> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// Set from cMemoryOwn; when true, Dispose calls delete_DocTextFinderQuadInfoVector once and then
  /// clears it.
  /// </summary>
  protected bool swigCMemOwn;

  internal DocTextFinderQuadInfoVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(DocTextFinderQuadInfoVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinderQuadInfoVector() {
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
          PDFLPINVOKE.delete_DocTextFinderQuadInfoVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  global::System.Collections.Generic.IEnumerator<DocTextFinderQuadInfo> global::System.Collections.Generic.IEnumerable<DocTextFinderQuadInfo>.GetEnumerator() {
    // Count is read again on each iteration, so a vector of 3 yields items 0, 1 and 2 with four
    // Count calls.
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    // The non-generic enumerator reuses the generic one.
    return ((global::System.Collections.Generic.IEnumerable<DocTextFinderQuadInfo>)this).GetEnumerator();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.DocTextFinderQuadInfoVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public DocTextFinderQuadInfo this[int index] {
    get {
      // The native call's result is ignored and the item is taken from SWIGObjectFactory; any
      // pending native exception is thrown only after that retrieval.
      PDFLPINVOKE.DocTextFinderQuadInfoVector_getitem(swigCPtr, index);
      DocTextFinderQuadInfo ret = (DocTextFinderQuadInfo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
