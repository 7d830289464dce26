/*
 * Wraps a native vector of doubles behind a list-like .NET surface: reads, writes and size queries
 * go through PDFLPINVOKE calls on the handle in swigCPtr. Every native call except the delete in
 * Dispose is followed by a check that throws any exception the native side left pending. The
 * native vector is freed on Dispose or finalization only while swigCMemOwn is set. Managed input
 * is copied in one Add at a time. The nested enumerator reads elements through the indexer and
 * stops once the element count differs from the count it saw at creation.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

namespace Dalrifen.PDFL {

internal class DoubleVector : IDisposable, IEnumerable<double>, System.Collections.IEnumerable
{
  /// <summary>
  /// Native vector pointer passed to every PDFLPINVOKE call; Dispose replaces it with a zero
  /// handle, which later Dispose calls treat as already done.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native vector; a wrapper built with false never frees
  /// it.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Adopts an existing native pointer; cMemoryOwn decides whether Dispose deletes it, as with the
  /// owning results of GetRange and Repeat.
  /// </summary>
  internal DoubleVector(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper maps to a zero pointer, so AddRange, InsertRange or SetRange with null hand the
  /// native side a null vector rather than throwing here.
  /// </summary>
  internal static HandleRef getCPtr(DoubleVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// The finalizer passes false, so DisposeChildren is skipped but an owned native vector is still
  /// deleted.
  /// </summary>
  ~DoubleVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Runs under a lock on this wrapper, so a finalizer and an explicit Dispose cannot both delete
  /// the pointer; the first call zeroes the handle and any later call finds it zero and does
  /// nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // Ownership is cleared before the delete call, so even if delete_DoubleVector throws,
          // the wrapper no longer claims the pointer.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DoubleVector(swigCPtr);
        }
        // A non-owning wrapper only forgets the pointer here; the native vector is left untouched.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }


  /// <summary>
  /// this() first creates an empty owned native vector, and each element is then appended with Add,
  /// one native call per element; the null check runs after that vector already exists.
  /// </summary>
  public DoubleVector(System.Collections.Generic.IEnumerable<double> c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (double element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Same as the IEnumerable overload; the collection's count is not used to reserve space, so
  /// elements are still added one at a time.
  /// </summary>
  public DoubleVector(System.Collections.Generic.ICollection<double> c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (double element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Empty, so for this class Dispose(true) and Dispose(false) differ only by this no-op call.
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
  /// No index check is made here; whatever the native side reports for a bad index is thrown
  /// through the pending-exception check in getitem or setitem.
  /// </summary>
  public double this[int index]  {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  public int Capacity {
    get {
      return (int)capacity();
    } 
  }

  /// <summary>
  /// Hands out getBase's raw native pointer; no wrapper is created for it.
  /// </summary>
  internal global::System.IntPtr Base {
    get {
      return getBase();
    }
  }

  /// <summary>
  /// Asks the native side afresh on each read; the enumerator relies on this to notice added or
  /// removed elements.
  /// </summary>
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
  /// Both shorter overloads delegate to the four-argument CopyTo with source index 0 and the full
  /// Count.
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
  /// Checks run in this order: null array, negative index, arrayIndex or count, a multi-dimensional
  /// array, then range. Example: with Count 5, index 3 and count 3, index+count is 6 &gt; 5, so it
  /// throws before copying anything. Elements are then read one by one with getitemcopy and stored
  /// with SetValue, which throws if the array's element type cannot hold a double.
  /// </summary>
  public void CopyTo(int index, System.Array array, int arrayIndex, int count)
  {
    if (array == null)
      throw new global::System.ArgumentNullException("array");
    if (index < 0)
      throw new global::System.ArgumentOutOfRangeException("index", "Value is less than zero");
    if (arrayIndex < 0)
      throw new global::System.ArgumentOutOfRangeException("arrayIndex", "Value is less than zero");
    if (count < 0)
      throw new global::System.ArgumentOutOfRangeException("count", "Value is less than zero");
    if (array.Rank > 1)
      throw new global::System.ArgumentException("Multi dimensional array.");
    if (index+count > this.Count || arrayIndex+count > array.Length)
      throw new global::System.ArgumentException("Number of elements to copy is too large.");
    for (int i=0; i<count; i++)
      array.SetValue(getitemcopy(index+i), arrayIndex+i);
  }

  /// <summary>
  /// The generic and non-generic paths both return a DoubleVectorEnumerator, which snapshots Count
  /// at creation.
  /// </summary>
  System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
    return new DoubleVectorEnumerator(this);
  }

  System.Collections.Generic.IEnumerator<double> System.Collections.Generic.IEnumerable<double>.GetEnumerator() {
    return new DoubleVectorEnumerator(this);
  }

  // Type-safe enumerator
  /// Note that the IEnumerator documentation requires an InvalidOperationException to be thrown
  /// whenever the collection is modified. This has been done for changes in the size of the
  /// collection but not when one of the elements of the collection is modified as it is a bit
  /// tricky to detect unmanaged code that modifies the collection under our feet.
  public sealed class DoubleVectorEnumerator : System.Collections.Generic.IEnumerator<double>, System.Collections.IEnumerator
  {
    /// <summary>
    /// currentIndex is -1 before the first successful MoveNext. currentObject holds the boxed
    /// current element, or null once a move fails. currentSize is the Count captured at creation.
    /// </summary>
    private DoubleVector collectionRef;
    private int currentIndex;
    private object currentObject;
    private int currentSize;

    public DoubleVectorEnumerator(DoubleVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    /// <summary>
    /// Only suppresses finalization; the vector itself is not disposed along with the enumerator.
    /// </summary>
    public void Dispose() {
      System.GC.SuppressFinalize(this);
    }

    /// <summary>
    /// A value of -1 means MoveNext has not yet succeeded. A null currentObject means the last
    /// MoveNext failed, whether at the end or after a size change.
    /// </summary>
    public double Current {
      get {
        if (currentIndex == -1)
          throw new System.InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new System.InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new System.InvalidOperationException("Collection modified.");
        return (double)currentObject;
      }
    }

    object System.Collections.IEnumerator.Current {
      get {
        return Current;
      }
    }

    /// <summary>
    /// Advances only while the next index is below the live Count and that Count still equals the
    /// snapshot. Example: a 3-element vector that gains one Add during enumeration has Count 4,
    /// which differs from 3, so MoveNext returns false and Current then throws.
    /// </summary>
    public bool MoveNext() {
      int currentSizeOfParentCollection = collectionRef.Count;
      bool moveOkay = (currentIndex+1 < currentSizeOfParentCollection) && (currentSizeOfParentCollection == currentSize);
      if (moveOkay) {
        currentIndex++;
        currentObject = collectionRef[currentIndex];
      } else {
        currentObject = null;
      }
      return moveOkay;
    }

    /// <summary>
    /// Rewinds before comparing sizes, so even when it throws, the enumerator is back at the start.
    /// It does not take a new snapshot, so after a size change every MoveNext keeps returning
    /// false.
    /// </summary>
    public void Reset() {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) {
        throw new System.InvalidOperationException("Collection modified.");
      }
    }
  }

  public void Clear() {
    PDFLPINVOKE.DoubleVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(double x) {
    PDFLPINVOKE.DoubleVector_Add(swigCPtr, x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.DoubleVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Takes a uint, so a negative length cannot be passed; the length goes to the native side as is.
  /// </summary>
  public void resize(uint arg0) {
    PDFLPINVOKE.DoubleVector_resize(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.DoubleVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void reserve(uint n) {
    PDFLPINVOKE.DoubleVector_reserve(swigCPtr, n);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Creates an empty native vector owned by this wrapper; the pending check runs only after the
  /// owning constructor has stored the pointer.
  /// </summary>
  public DoubleVector() : this(PDFLPINVOKE.new_DoubleVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Passes capacity to the native constructor; this wrapper owns and frees the vector it returns.
  /// </summary>
  public DoubleVector(int capacity) : this(PDFLPINVOKE.new_DoubleVector__SWIG_1(capacity), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// CopyTo reads through this and the indexer through getitem; each call crosses into native code
  /// for a single element.
  /// </summary>
  private double getitemcopy(int index) {
    double ret = PDFLPINVOKE.DoubleVector_getitemcopy(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private double getitem(int index) {
    double ret = PDFLPINVOKE.DoubleVector_getitem(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, double val) {
    PDFLPINVOKE.DoubleVector_setitem(swigCPtr, index, val);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A null values argument becomes a zero pointer through getCPtr, and the native side decides
  /// what that means.
  /// </summary>
  public void AddRange(DoubleVector values) {
    PDFLPINVOKE.DoubleVector_AddRange(swigCPtr, DoubleVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A zero pointer from the native side yields null. Otherwise the new wrapper owns the returned
  /// vector and deletes it on Dispose or finalization. The choice is made before the pending check,
  /// so a native error still throws.
  /// </summary>
  public DoubleVector GetRange(int index, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.DoubleVector_GetRange(swigCPtr, index, count);
    DoubleVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new DoubleVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, double x) {
    PDFLPINVOKE.DoubleVector_Insert(swigCPtr, index, x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, DoubleVector values) {
    PDFLPINVOKE.DoubleVector_InsertRange(swigCPtr, index, DoubleVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.DoubleVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.DoubleVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Follows the same ownership rule as GetRange: a new owned wrapper around the natively built
  /// vector, or null for a zero pointer.
  /// </summary>
  public static DoubleVector Repeat(double value, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.DoubleVector_Repeat(value, count);
    DoubleVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new DoubleVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.DoubleVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.DoubleVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Values are handed over as a native pointer through getCPtr, as in AddRange and InsertRange.
  /// </summary>
  public void SetRange(int index, DoubleVector values) {
    PDFLPINVOKE.DoubleVector_SetRange(swigCPtr, index, DoubleVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal global::System.IntPtr getBase() {
    global::System.IntPtr ret = PDFLPINVOKE.DoubleVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}
}
