/*
 * Keeps a native list of integers that .NET code can build from any sequence, add to, count, index
 * and enumerate. Each member makes one PDFLPINVOKE call and then throws any pending native error.
 * The wrapper owns the list it creates, so Dispose or the finalizer deletes it.
 */
namespace Dalrifen.PDFL {

internal class Int32Vector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<int> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Int32Vector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Int32Vector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Int32Vector() {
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
          PDFLPINVOKE.delete_Int32Vector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The parameterless constructor runs first and creates the empty native list, and then each
  /// element is cast to int and added. For example, new Int32Vector(new[] {3, 5}) ends with Count
  /// 2. An element that is not an int throws InvalidCastException after the earlier elements have
  /// already been added.
  /// </summary>
  public Int32Vector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (int element in c) {
      this.Add(element);
    }
  }

  public Int32Vector() : this(PDFLPINVOKE.new_Int32Vector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  global::System.Collections.Generic.IEnumerator<int> global::System.Collections.Generic.IEnumerable<int>.GetEnumerator() {
    // Indices run from 0 to Count - 1, and Count is read again on each pass.
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<int>)this).GetEnumerator();
  }

  public void Add(int x) {
    PDFLPINVOKE.Int32Vector_Add(swigCPtr, x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.Int32Vector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public int this[int index] {
    get {
      // The native call returns the value itself, so no object factory is involved.
      int ret = PDFLPINVOKE.Int32Vector_getitem(swigCPtr, index);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
