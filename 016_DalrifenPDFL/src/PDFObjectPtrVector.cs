/*
 * Presents a native vector of PDFObject pointers as a list-like collection. Each operation is
 * forwarded to a PDFLPINVOKE entry point, and any exception the native side left pending is
 * rethrown afterwards. The wrapper keeps a handle plus an ownership flag, and only an owning
 * wrapper deletes the native vector on disposal. Element reads pass through
 * PDFObject.ConstructorRetrieve, which ignores the returned pointer and takes the wrapper from
 * SWIGObjectFactory. Enumeration uses a nested enumerator that records Count when it is created
 * and stops once the size differs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {
internal class PDFObjectPtrVector : IDisposable, IEnumerable<PDFObject>, IEnumerable {
  private HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper must delete the native vector; set to false on disposal so deletion
  /// happens at most once.
  /// </summary>
  protected bool swigCMemOwn;

  internal PDFObjectPtrVector(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(PDFObjectPtrVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~PDFObjectPtrVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Locks the wrapper, deletes the native vector only when it is owned, and then zeroes the handle
  /// so repeated calls are no-ops.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {

          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFObjectPtrVector(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

/// <summary>
/// Chains to this() so an empty native vector exists before the null check and the
/// element-by-element Add calls run.
/// </summary>
public PDFObjectPtrVector(IEnumerable<PDFObject> c) : this() {
  if (c == null)
    throw new ArgumentNullException("c");
  foreach (PDFObject element in c) {
    this.Add(element);
  }
}

/// <summary>
/// Behaves like the IEnumerable overload; overload resolution picks this one for arguments typed as
/// ICollection.
/// </summary>
public PDFObjectPtrVector(ICollection<PDFObject> c) : this() {
  if (c == null)
    throw new ArgumentNullException("c");
  foreach (PDFObject element in c) {
    this.Add(element);
  }
}


  /// <summary>
  /// The vector has nothing extra to release, but Dispose still calls this when disposing
  /// explicitly.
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
  /// Both directions go to native getitem and setitem; an out-of-range index is reported only
  /// through the pending native exception.
  /// </summary>
  public PDFObject this[int index] {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  /// <summary>
  /// Converts the native unsigned capacity to int.
  /// </summary>
  public int Capacity {
    get {
      return (int)capacity();
    }
  }

  /// <summary>
  /// Exposes the raw pointer to the native storage.
  /// </summary>
  internal global::System.IntPtr Base {
    get {
      return getBase();
    }
  }

  /// <summary>
  /// Converts the native unsigned size to int; CopyTo and the enumerator rely on this value.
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
  /// Copies every element into array starting at array position 0.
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
  /// Checks run in order: null array, negative arguments, multi-dimensional array, then range. For
  /// example, with Count 5, index 3 and count 3, the sum 6 exceeds 5, so ArgumentException is
  /// thrown before anything is copied.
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
    // Reads through getitemcopy rather than the indexer's getitem, writing each element at the
    // shifted array position.
    for (int i=0; i<count; i++)
      array.SetValue(getitemcopy(index+i), arrayIndex+i);
  }


  /// <summary>
  /// Each call returns a fresh enumerator, so separate loops keep separate positions.
  /// </summary>
  System.Collections.IEnumerator IEnumerable.GetEnumerator() {
    return new PDFObjectPtrVectorEnumerator(this);
  }

  IEnumerator<PDFObject> IEnumerable<PDFObject>.GetEnumerator() {
    return new PDFObjectPtrVectorEnumerator(this);
  }

  public void Clear() { PDFLPINVOKE.PDFObjectPtrVector_Clear(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /// <summary>
  /// A null x passes a zero handle to the native side.
  /// </summary>
  public void Add(PDFObject x) { PDFLPINVOKE.PDFObjectPtrVector_Add(swigCPtr, PDFObject.getCPtr(x));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  private uint size() { uint ret = PDFLPINVOKE.PDFObjectPtrVector_size(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  public void resize(uint arg0) { PDFLPINVOKE.PDFObjectPtrVector_resize(swigCPtr, arg0);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  private uint capacity() { uint ret = PDFLPINVOKE.PDFObjectPtrVector_capacity(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  private void reserve(uint n) { PDFLPINVOKE.PDFObjectPtrVector_reserve(swigCPtr, n);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /// <summary>
  /// Marks the new native vector as owned by this wrapper, unlike vectors reached only through a
  /// handle passed in with ownership false.
  /// </summary>
  public PDFObjectPtrVector() : this(PDFLPINVOKE.new_PDFObjectPtrVector__SWIG_0(), true) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public PDFObjectPtrVector(int capacity) : this(PDFLPINVOKE.new_PDFObjectPtrVector__SWIG_1(capacity), true) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /// <summary>
  /// The native call leaves the element in the object factory, and ConstructorRetrieve must fetch
  /// it straight away; the pending-exception check runs after retrieval.
  /// </summary>
  private PDFObject getitemcopy(int index) { PDFObject ret = PDFObject.ConstructorRetrieve(PDFLPINVOKE.PDFObjectPtrVector_getitemcopy(swigCPtr, index)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  private PDFObject getitem(int index) { PDFObject ret = PDFObject.ConstructorRetrieve(PDFLPINVOKE.PDFObjectPtrVector_getitem(swigCPtr, index)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  private void setitem(int index, PDFObject val) { PDFLPINVOKE.PDFObjectPtrVector_setitem(swigCPtr, index, PDFObject.getCPtr(val));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void AddRange(PDFObjectPtrVector values) { PDFLPINVOKE.PDFObjectPtrVector_AddRange(swigCPtr, PDFObjectPtrVector.getCPtr(values));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /// <summary>
  /// A zero pointer from the native call becomes null; otherwise the new wrapper owns the returned
  /// vector.
  /// </summary>
  public PDFObjectPtrVector GetRange(int index, int count) { global::System.IntPtr cPtr = PDFLPINVOKE.PDFObjectPtrVector_GetRange(swigCPtr, index, count); PDFObjectPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new PDFObjectPtrVector(cPtr, true); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  public void Insert(int index, PDFObject x) { PDFLPINVOKE.PDFObjectPtrVector_Insert(swigCPtr, index, PDFObject.getCPtr(x));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void InsertRange(int index, PDFObjectPtrVector values) { PDFLPINVOKE.PDFObjectPtrVector_InsertRange(swigCPtr, index, PDFObjectPtrVector.getCPtr(values));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void RemoveAt(int index) { PDFLPINVOKE.PDFObjectPtrVector_RemoveAt(swigCPtr, index);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void RemoveRange(int index, int count) { PDFLPINVOKE.PDFObjectPtrVector_RemoveRange(swigCPtr, index, count);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /// <summary>
  /// Builds a new owned vector holding value count times, or returns null if the native call
  /// returns a zero pointer.
  /// </summary>
  public static PDFObjectPtrVector Repeat(PDFObject value, int count) { global::System.IntPtr cPtr = PDFLPINVOKE.PDFObjectPtrVector_Repeat(PDFObject.getCPtr(value), count); PDFObjectPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new PDFObjectPtrVector(cPtr, true); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  public void Reverse() { PDFLPINVOKE.PDFObjectPtrVector_Reverse__SWIG_0(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void Reverse(int index, int count) { PDFLPINVOKE.PDFObjectPtrVector_Reverse__SWIG_1(swigCPtr, index, count);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  public void SetRange(int index, PDFObjectPtrVector values) { PDFLPINVOKE.PDFObjectPtrVector_SetRange(swigCPtr, index, PDFObjectPtrVector.getCPtr(values));if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  internal global::System.IntPtr getBase() { global::System.IntPtr ret = PDFLPINVOKE.PDFObjectPtrVector_getBase(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /// <summary>
  /// Iterates by index through the indexer, treating any change in Count since creation as a
  /// modification.
  /// </summary>
  public sealed class PDFObjectPtrVectorEnumerator : IEnumerator<PDFObject>
  {
    private PDFObjectPtrVector collectionRef;
    private int currentIndex;
    private object currentObject;
    /// <summary>
    /// Count recorded at construction; MoveNext and Reset compare the live Count against it.
    /// </summary>
    private int currentSize;

    /// <summary>
    /// Index -1 places the enumerator before the first element.
    /// </summary>
    public PDFObjectPtrVectorEnumerator(PDFObjectPtrVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    // type-safe enumerator
    // Dispose should not throw when callint cleanup code.
    public void Dispose() {
      // Holds no native resource of its own, so there is nothing to release beyond suppressing
      // finalization.
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Gets the element in the collection at the current position of the enumerator.
    /// </summary>
    public PDFObject Current {
      // Rejects reads before the first MoveNext, past the recorded end, and whenever currentObject
      // is null.
      get {
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (PDFObject)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object IEnumerator.Current {
      get {
        return Current;
      }
    }

    // Returns true if the next object in the enumeration is
    // available and moves forward the Enumerator to it.
    public bool MoveNext() {
      int size = collectionRef.Count;
      // Advances only if the next index is in range and the size still matches the recorded one;
      // with 3 recorded and 4 now, it returns false even at index 0.
      bool moveOkay = (currentIndex+1 < size) && (size == currentSize);
      if (moveOkay) {
        currentIndex++;
        currentObject = collectionRef[currentIndex];
      } else {
        // Clearing the object makes a later read of Current throw.
        currentObject = null;
      }
      return moveOkay;
    }

    //Resets the enumerator to the first element in the collection
    /// <summary>
    /// Sets an enumerator to its initial position, which is before
    /// the first element in the collection.
    /// </summary>
    public void Reset() {
      // The position is reset before the size check, so the enumerator is rewound even when it
      // then throws.
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) {
        throw new InvalidOperationException("Collection modified.");
      }
    }
  }
}
}
