/*
 * Wraps a native vector of Function pointers so managed code can use it like a list. Each
 * operation passes the held handle to a PDFLPINVOKE entry point, then checks
 * PDFLPINVOKE.SWIGPendingException and rethrows any exception the native side queued. A wrapper
 * may or may not own the native vector. Dispose or the finalizer deletes it only when owned, then
 * zeroes the handle so that later disposal does nothing. Enumeration uses the nested enumerator,
 * which reads items by index and stops once the element count no longer matches the count it
 * captured at start.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

internal class FunctionPtrVector : IDisposable, IEnumerable<Function> {
  /// <summary>
  /// Native vector address, held in a HandleRef tied to this wrapper; reset to a zero handle once
  /// disposed.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native vector; cleared before the delete so it happens
  /// at most once.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Adopts an existing native pointer; cMemoryOwn decides whether Dispose frees it. GetRange and
  /// Repeat pass true for the vectors they receive.
  /// </summary>
  internal FunctionPtrVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper maps to a zero handle, so native calls receive a null pointer instead of this
  /// method throwing.
  /// </summary>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FunctionPtrVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Runs only when Dispose was never called; passing false skips DisposeChildren.
  /// </summary>
  ~FunctionPtrVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The lock keeps two disposals of the same instance from both deleting. A non-owning wrapper
  /// only drops its handle and frees nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          // Ownership is cleared before the native delete, so a second call will not delete again
          // even if this one throws.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FunctionPtrVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Starts from an empty owned vector created by the parameterless constructor, then appends
  /// elements in enumeration order; a null source throws ArgumentNullException.
  /// </summary>
  public FunctionPtrVector(IEnumerable<Function> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Function element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Behaves like the IEnumerable overload, appending each element of the collection in order.
  /// </summary>
  public FunctionPtrVector(ICollection<Function> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Function element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Empty, so the disposing branch of Dispose(bool) only deletes the native vector.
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
  /// Reads go through getitem and writes through setitem; any exception the native side queues for
  /// the index is rethrown.
  /// </summary>
  public Function this[int index]  {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  /// <summary>
  /// The native capacity is unsigned and is narrowed to int, as Count does with size.
  /// </summary>
  public int Capacity {
    get {
      return (int)capacity();
    }
  }

  internal global::System.IntPtr Base {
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
    /// Copies the whole vector into array starting at array index 0.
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
    /// All arguments are validated before anything is copied. Example: Count 5, index 2, count 3,
    /// arrayIndex 0 and a 3-slot array copies items 2, 3 and 4 into slots 0, 1 and 2. With count 4,
    /// index+count is 6, which exceeds 5, so ArgumentException is thrown.
    /// </summary>
    public void CopyTo(int index, System.Array array, int arrayIndex, int count)
    {
      if (array == null)
        throw new System.ArgumentNullException("array");
      if (index < 0)
        throw new System.ArgumentOutOfRangeException("index", "Value is less than zero");
      if (arrayIndex < 0)
        throw new System.ArgumentOutOfRangeException("arrayIndex", "Value is less than zero");
      if (count < 0)
        throw new System.ArgumentOutOfRangeException("count", "Value is less than zero");
      if (array.Rank > 1)
        throw new System.ArgumentException("Multi dimensional array.");
      if (index+count > this.Count || arrayIndex+count > array.Length)
        throw new System.ArgumentException("Number of elements to copy is too large.");
      // Reads through getitemcopy, not the getitem path the indexer uses.
      for (int i=0; i<count; i++)
        array.SetValue(getitemcopy(index+i), arrayIndex+i);
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
      return new FunctionPtrVectorEnumerator(this);
    }

    IEnumerator<Function> System.Collections.Generic.IEnumerable<Function>.GetEnumerator() {
      return new FunctionPtrVectorEnumerator(this);
    }

  /// <summary>
  /// Captures Count at creation and refuses to advance once the live count differs. An Add or
  /// Remove during iteration is caught this way, but a change that keeps the size, such as setting
  /// an item, is not.
  /// </summary>
  public sealed class FunctionPtrVectorEnumerator : System.Collections.Generic.IEnumerator<Function>, System.Collections.IEnumerator
  {
    private FunctionPtrVector collectionRef;
    private int currentIndex;
    /// <summary>
    /// Item loaded by the last successful MoveNext; set to null whenever MoveNext returns false or
    /// Reset runs.
    /// </summary>
    private object currentObject;
    /// <summary>
    /// Count captured at construction and compared on every MoveNext.
    /// </summary>
    private int currentSize;

    public FunctionPtrVectorEnumerator(FunctionPtrVector collection)
    {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    // Type-safe iterator Current
    public Function Current
    {
      get
      {
        // Checks run in order: not started, index past the captured size, then no loaded item.
        if (currentIndex == -1)
          throw new System.InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new System.InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new System.InvalidOperationException("Collection modified.");
        return (Function)currentObject;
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
      // Advances only if another item exists and the size still equals the snapshot. Example:
      // snapshot 3 at index 1 moves to index 2. If an Add made the count 4, it returns false and
      // clears the current item.
      bool moveOkay = (currentIndex+1 < size) && (size == currentSize);
      if (moveOkay)
      {
        currentIndex++;
        currentObject = collectionRef[currentIndex];
      }
      else
        currentObject = null;
      return moveOkay;
    }

    /// <summary>
    /// The position is cleared before the size check, so the enumerator is rewound even when Reset
    /// throws.
    /// </summary>
    public void Reset()
    {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize)
        throw new System.InvalidOperationException("Collection modified.");
    }

    /// <summary>
    /// Releases nothing, since the enumerator holds only a managed reference to the vector.
    /// </summary>
    public void Dispose() {
      GC.SuppressFinalize(this);
    }
  }

  public void Clear() {
    PDFLPINVOKE.FunctionPtrVector_Clear(swigCPtr);
    // A native failure is queued in SWIGPendingException, and this check rethrows it once the call
    // returns; every wrapper call here ends the same way.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Passes the native handle of x from Function.getCPtr.
  /// </summary>
  public void Add(Function x) {
    PDFLPINVOKE.FunctionPtrVector_Add(swigCPtr, Function.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.FunctionPtrVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Public, unlike size, capacity and reserve, which are reached only through Count, Capacity or
  /// not at all.
  /// </summary>
  public void resize(uint arg0) {
    PDFLPINVOKE.FunctionPtrVector_resize(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.FunctionPtrVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void reserve(uint n) {
    PDFLPINVOKE.FunctionPtrVector_reserve(swigCPtr, n);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Allocates a new empty native vector that this wrapper owns.
  /// </summary>
  public FunctionPtrVector() : this(PDFLPINVOKE.new_FunctionPtrVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public FunctionPtrVector(int capacity) : this(PDFLPINVOKE.new_FunctionPtrVector__SWIG_1(capacity), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private Function getitemcopy(int index) {
    // The managed Function comes from Function.ConstructorRetrieve, given the native item pointer.
    Function ret = Function.ConstructorRetrieve(PDFLPINVOKE.FunctionPtrVector_getitemcopy(swigCPtr, index));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private Function getitem(int index) {
    Function ret = Function.ConstructorRetrieve(PDFLPINVOKE.FunctionPtrVector_getitem(swigCPtr, index));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, Function val) {
    PDFLPINVOKE.FunctionPtrVector_setitem(swigCPtr, index, Function.getCPtr(val));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A null values argument passes a zero handle through getCPtr.
  /// </summary>
  public void AddRange(FunctionPtrVector values) {
    PDFLPINVOKE.FunctionPtrVector_AddRange(swigCPtr, FunctionPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Returns a new owning wrapper, or null when the native call yields a zero pointer.
  /// </summary>
  public FunctionPtrVector GetRange(int index, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.FunctionPtrVector_GetRange(swigCPtr, index, count);
    FunctionPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new FunctionPtrVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, Function x) {
    PDFLPINVOKE.FunctionPtrVector_Insert(swigCPtr, index, Function.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, FunctionPtrVector values) {
    PDFLPINVOKE.FunctionPtrVector_InsertRange(swigCPtr, index, FunctionPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.FunctionPtrVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.FunctionPtrVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static; like GetRange, it returns an owning wrapper, or null for a zero pointer.
  /// </summary>
  public static FunctionPtrVector Repeat(Function value, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.FunctionPtrVector_Repeat(Function.getCPtr(value), count);
    FunctionPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new FunctionPtrVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.FunctionPtrVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.FunctionPtrVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRange(int index, FunctionPtrVector values) {
    PDFLPINVOKE.FunctionPtrVector_SetRange(swigCPtr, index, FunctionPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Raw address of the native element storage, also exposed through Base.
  /// </summary>
  internal global::System.IntPtr getBase() {
    global::System.IntPtr ret = PDFLPINVOKE.FunctionPtrVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}

}
