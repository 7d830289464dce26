/*
 * Wraps a native list of DocTextFinderMatch objects behind a .NET collection interface. Each
 * operation is forwarded through a PDFLPINVOKE call on the native handle, and any exception the
 * native side left pending is rethrown right after the call. The wrapper holds a handle and an
 * ownership flag, and only an owning wrapper deletes the native list on Dispose or finalization.
 * The indexer hands out non-owning views into the list, while CopyTo hands out owning copies. The
 * nested enumerator walks the list by index through the indexer and stops once Count differs from
 * its starting snapshot.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

namespace Dalrifen.PDFL {

internal class DocTextFinderMatchVector : IDisposable, IEnumerable<DocTextFinderMatch> {
  private HandleRef swigCPtr;

  /// <summary>
  /// True when this wrapper must delete the native list; it is cleared before the delete call so a
  /// later Dispose or the finalizer does not delete the list twice.
  /// </summary>
  protected bool swigCMemOwn;

  internal DocTextFinderMatchVector(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(DocTextFinderMatchVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinderMatchVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The lock serializes disposal on this object. The handle is zeroed even when the list was not
  /// owned, so later calls pass a zero handle to the native side instead of a stale pointer.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock (this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DocTextFinderMatchVector(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Creates an empty owned native list through the parameterless constructor, then appends
  /// elements one Add call at a time. A null source throws only after that empty native list
  /// already exists.
  /// </summary>
  public DocTextFinderMatchVector(IEnumerable<DocTextFinderMatch> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (DocTextFinderMatch element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Behaves the same as the IEnumerable overload: an empty owned list is filled by repeated Add
  /// calls.
  /// </summary>
  public DocTextFinderMatchVector(ICollection<DocTextFinderMatch> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (DocTextFinderMatch element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Has nothing to release here, so Dispose(true) deletes only the native list itself.
  /// </summary>
  private void DisposeChildren() {
  }

  public bool IsFixedSize {
    get {
      return false;
    }
  }

  public bool IsReadOnly {
    get {
      return false;
    }
  }

  /// <summary>
  /// The getter wraps the stored element without ownership, so the returned object is valid only
  /// while the list and that slot stay unchanged. The setter passes the value's native handle to
  /// setitem.
  /// </summary>
  public DocTextFinderMatch this[int index]  {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  /// <summary>
  /// Capacity and Count read unsigned sizes from native code and cast them to int.
  /// </summary>
  public int Capacity {
    get {
      return (int)capacity();
    }
  }

  internal IntPtr Base {
    get {
      return getBase();
    }
  }

  public int Count {
    get {
      return (int)size();
    }
  }

  public bool IsSynchronized {
    get {
      return false;
    }
  }

  /// <summary>
  /// Copies every element, starting at list position 0.
  /// </summary>
  public void CopyTo(System.Array array)
  {
    CopyTo(0, array, 0, this.Count);
  }

  public void CopyTo(System.Array array, int arrayIndex)
  {
    CopyTo(0, array, arrayIndex, this.Count);
  }

  /// <summary>
  /// All arguments are checked before anything is copied. For example, with Count 5, index 3 and
  /// count 3, the sum 6 exceeds 5 and the call throws. Each element comes from getitemcopy, so the
  /// array receives owning wrappers that stay valid after the list changes.
  /// </summary>
  public void CopyTo(int index, System.Array array, int arrayIndex, int count)
  {
    if (array == null)
      throw new ArgumentNullException("array");
    if (index < 0)
      throw new ArgumentOutOfRangeException("index", "Value is less than zero");
    if (arrayIndex < 0)
      throw new ArgumentOutOfRangeException("arrayIndex", "Value is less than zero");
    if (count < 0)
      throw new ArgumentOutOfRangeException("count", "Value is less than zero");
    if (array.Rank > 1)
      throw new ArgumentException("Multi dimensional array.");
    if (index+count > this.Count || arrayIndex+count > array.Length)
      throw new ArgumentException("Number of elements to copy is too large.");
    for (int i=0; i<count; i++)
      array.SetValue(getitemcopy(index+i), arrayIndex+i);
  }

  IEnumerator System.Collections.IEnumerable.GetEnumerator() {
    return new DocTextFinderMatchVectorEnumerator(this);
  }

  IEnumerator<DocTextFinderMatch> System.Collections.Generic.IEnumerable<DocTextFinderMatch>.GetEnumerator() {
    return new DocTextFinderMatchVectorEnumerator(this);
  }

  public void Clear() {
    PDFLPINVOKE.DocTextFinderMatchVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// getCPtr turns a null element into a zero handle, so null reaches native code instead of
  /// failing in .NET.
  /// </summary>
  public void Add(DocTextFinderMatch x) {
    PDFLPINVOKE.DocTextFinderMatchVector_Add(swigCPtr, DocTextFinderMatch.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.DocTextFinderMatchVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.DocTextFinderMatchVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Creates a fresh native list and marks this wrapper as its owner.
  /// </summary>
  public DocTextFinderMatchVector() : this(PDFLPINVOKE.new_DocTextFinderMatchVector(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Wraps a native copy with ownership, so disposing the returned object deletes only that copy.
  /// </summary>
  private DocTextFinderMatch getitemcopy(int index) {
    DocTextFinderMatch ret = new DocTextFinderMatch(PDFLPINVOKE.DocTextFinderMatchVector_getitemcopy(swigCPtr, index), true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Wraps the element in place without ownership; disposing the result only zeroes its handle and
  /// leaves the list element intact.
  /// </summary>
  private DocTextFinderMatch getitem(int index) {
    DocTextFinderMatch ret = new DocTextFinderMatch(PDFLPINVOKE.DocTextFinderMatchVector_getitem(swigCPtr, index), false);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, DocTextFinderMatch val) {
    PDFLPINVOKE.DocTextFinderMatchVector_setitem(swigCPtr, index, DocTextFinderMatch.getCPtr(val));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddRange(DocTextFinderMatchVector values) {
    PDFLPINVOKE.DocTextFinderMatchVector_AddRange(swigCPtr, DocTextFinderMatchVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A zero native pointer yields null; otherwise the new sub-list is owned by the returned
  /// wrapper. The pending-exception check runs after wrapping, so a wrapper may be created just
  /// before an exception is thrown.
  /// </summary>
  public DocTextFinderMatchVector GetRange(int index, int count) {
    IntPtr cPtr = PDFLPINVOKE.DocTextFinderMatchVector_GetRange(swigCPtr, index, count);
    DocTextFinderMatchVector ret = (cPtr == IntPtr.Zero) ? null : new DocTextFinderMatchVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, DocTextFinderMatch x) {
    PDFLPINVOKE.DocTextFinderMatchVector_Insert(swigCPtr, index, DocTextFinderMatch.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, DocTextFinderMatchVector values) {
    PDFLPINVOKE.DocTextFinderMatchVector_InsertRange(swigCPtr, index, DocTextFinderMatchVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.DocTextFinderMatchVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.DocTextFinderMatchVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static: builds a new owned list from count references to value's native handle, or returns
  /// null if native code returns no pointer.
  /// </summary>
  public static DocTextFinderMatchVector Repeat(DocTextFinderMatch value, int count) {
    IntPtr cPtr = PDFLPINVOKE.DocTextFinderMatchVector_Repeat(DocTextFinderMatch.getCPtr(value), count);
    DocTextFinderMatchVector ret = (cPtr == IntPtr.Zero) ? null : new DocTextFinderMatchVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.DocTextFinderMatchVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.DocTextFinderMatchVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRange(int index, DocTextFinderMatchVector values) {
    PDFLPINVOKE.DocTextFinderMatchVector_SetRange(swigCPtr, index, DocTextFinderMatchVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Exposes the raw native pointer of the list's storage for internal callers through Base.
  /// </summary>
  internal IntPtr getBase() {
    IntPtr ret = PDFLPINVOKE.DocTextFinderMatchVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public sealed class DocTextFinderMatchVectorEnumerator : System.Collections.Generic.IEnumerator<DocTextFinderMatch>
  {
    private DocTextFinderMatchVector collectionRef;
    private int currentIndex;
    private object currentObject;
    /// <summary>
    /// Snapshot of Count taken at construction; MoveNext and Reset compare against it to detect
    /// size changes.
    /// </summary>
    private int currentSize;

    public DocTextFinderMatchVectorEnumerator(DocTextFinderMatchVector collection)
    {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    // Type-safe iterator Current
    public DocTextFinderMatch Current
    {
      get
      {
        // The checks run in this order: not yet started, past the end, then no current item. After
        // MoveNext has returned false, currentObject is null, so the last check fires.
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (DocTextFinderMatch)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object System.Collections.IEnumerator.Current
    {
      get
      {
        return Current;
      }
    }

    public bool MoveNext()
    {
      int size = collectionRef.Count;
      // Advances only if the next index is in range and Count still equals the snapshot. For
      // example, with a snapshot of 3 and currentIndex 2, the test 3 < 3 fails and false is
      // returned. Replacing items through the setter keeps Count the same, so that goes
      // undetected.
      bool moveOkay = (currentIndex+1 < size) && (size == currentSize);
      if (moveOkay)
      {
        currentIndex++;
        // Each step fetches a non-owning wrapper through the indexer, not a copy.
        currentObject = collectionRef[currentIndex];
      }
      else
        currentObject = null;
      return moveOkay;
    }

    /// <summary>
    /// The position is cleared before the size check, so the enumerator is rewound even when it
    /// throws.
    /// </summary>
    public void Reset()
    {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize)
        throw new InvalidOperationException("Collection modified.");
    }

    /// <summary>
    /// Holds no native resource; disposing only suppresses finalization.
    /// </summary>
    public void Dispose() {
      GC.SuppressFinalize(this);
    }
  }


}

} // namespace Dalrifen.PDFL
