/*
 * Wraps a native vector of ColorConvertActions behind a list-like .NET API. Each operation
 * forwards swigCPtr to a PDFLPINVOKE entry point and then rethrows any exception the native side
 * left pending. Elements from the indexer are non-owning wrappers over the vector's storage,
 * CopyTo produces owning copies, and GetRange and Repeat return new owning vectors. The nested
 * enumerator reads through the indexer. It stops when Count differs from the count it captured at
 * creation.
 */
namespace Dalrifen.PDFL {
  using System;
  using System.Runtime.InteropServices;
  using System.Collections;
  using System.Collections.Generic;


  /// <summary>
  /// None of the members cache elements, so Count and the indexer reflect the native vector at the
  /// moment of each call.
  /// </summary>
  internal class ColorConvertActionsVector : IDisposable, IEnumerable<ColorConvertActions>,
          IEnumerable {
    /// <summary>
    /// Same ownership scheme as ColorConvertActions: Dispose zeroes the handle, and swigCMemOwn
    /// decides whether delete_ColorConvertActionsVector is called.
    /// </summary>
    private HandleRef swigCPtr;
    protected bool swigCMemOwn;

    internal ColorConvertActionsVector(IntPtr cPtr, bool cMemoryOwn) {
      swigCMemOwn = cMemoryOwn;
      swigCPtr = new HandleRef(this, cPtr);
    }

    /// <summary>
    /// Null maps to a zero handle, so AddRange, InsertRange and SetRange given a null vector pass a
    /// null pointer to native code instead of throwing here.
    /// </summary>
    internal static HandleRef getCPtr(ColorConvertActionsVector obj) {
      return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
    }

    ~ColorConvertActionsVector() {
      Dispose(false);
    }

    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// DisposeChildren is empty for this type, so the explicit and finalizer paths differ only by
    /// that no-op, and an owning vector is deleted on both.
    /// </summary>
    public virtual void Dispose(bool disposing) {
      lock(this) {
        if(swigCPtr.Handle != IntPtr.Zero) {
          if (swigCMemOwn) {
            if (disposing) {
              DisposeChildren();
            }

            swigCMemOwn = false;
            PDFLPINVOKE.delete_ColorConvertActionsVector(swigCPtr);
          }
          swigCPtr = new HandleRef(null, IntPtr.Zero);
        }
      }
    }


    /// <summary>
    /// Chains to the parameterless constructor, so the native vector already exists before the null
    /// check, and elements are then appended one at a time through Add.
    /// </summary>
    public ColorConvertActionsVector(IEnumerable<ColorConvertActions> c)
        : this() {
      if (c == null)
        throw new ArgumentNullException("c");
      foreach (ColorConvertActions element in c) {
        this.Add(element);
      }
    }

    /// <summary>
    /// Behaves like the IEnumerable overload. The collection's count is not used to reserve
    /// capacity ahead of the appends.
    /// </summary>
    public ColorConvertActionsVector(ICollection<ColorConvertActions> c) : this() {
      if (c == null)
        throw new ArgumentNullException("c");
      foreach (ColorConvertActions element in c) {
        this.Add(element);
      }
    }

    private void DisposeChildren() {
    }

    /// <summary>
    /// Always false: the size changes through Add, Insert and the Remove methods, and the indexer
    /// setter replaces elements in place.
    /// </summary>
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
    /// The getter wraps what getitem returns in a wrapper that does not own it. CopyTo reads through
    /// getitemcopy instead.
    /// </summary>
    public ColorConvertActions this[int index] {
      get {
	    return getitem(index);
      }
      // Replacing an element leaves Count unchanged, so an enumerator that is already running does
      // not notice the replacement.
      set {
	    setitem(index, value);
      }
    }

    /// <summary>
    /// capacity() returns an unsigned native count, which is cast to int here.
    /// </summary>
    public int Capacity {
      get {
	    return (int)capacity();
      }
    }

    /// <summary>
    /// Returns the raw pointer from the native getBase call, with no ownership or lifetime tracking
    /// attached.
    /// </summary>
    internal IntPtr Base {
      get {
	    return getBase();
      }
    }

    /// <summary>
    /// Queries the native size on every read, and the enumerator relies on this to notice when the
    /// size changes.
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
    /// Both short overloads copy the whole vector, starting from element 0.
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
    /// All argument checks run before any element is copied, so a rejected call leaves the array
    /// untouched.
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
      // Example: with Count 5, index 3 and count 3, the sum 3+3 is 6, which exceeds 5, so the call
      // throws. With index 2 instead, elements 2, 3 and 4 are copied.
      if (index+count > this.Count || arrayIndex+count > array.Length)
        throw new ArgumentException("Number of elements to copy is too large.");
      // Each slot receives an owning copy from getitemcopy, so disposing an array entry deletes
      // only that copy and not the vector's element.
      for (int i=0; i<count; i++)
        array.SetValue(getitemcopy(index+i), arrayIndex+i);
    }

    /// <summary>
    /// Both GetEnumerator methods create the same nested enumerator, and it takes its size snapshot
    /// at that moment.
    /// </summary>
    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
      return new ColorConvertActionsVectorEnumerator(this);
    }

    IEnumerator<ColorConvertActions> IEnumerable<ColorConvertActions>.GetEnumerator() {
      return new ColorConvertActionsVectorEnumerator(this);
    }

    public void Clear() {
      PDFLPINVOKE.ColorConvertActionsVector_Clear(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// x's handle is passed as is. This wrapper does not check x for null, so a null x reaches
    /// native code as a zero handle.
    /// </summary>
    public void Add(ColorConvertActions x) {
      PDFLPINVOKE.ColorConvertActionsVector_Add(swigCPtr, ColorConvertActions.getCPtr(x));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    private uint size() {
      uint ret = PDFLPINVOKE.ColorConvertActionsVector_size(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    private uint capacity() {
      uint ret = PDFLPINVOKE.ColorConvertActionsVector_capacity(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    public ColorConvertActionsVector() : this(PDFLPINVOKE.new_ColorConvertActionsVector(), true) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// Owning wrapper: disposing it deletes the native object that getitemcopy returned.
    /// </summary>
    private ColorConvertActions getitemcopy(int index) {
      ColorConvertActions ret = new ColorConvertActions(PDFLPINVOKE.ColorConvertActionsVector_getitemcopy(swigCPtr, index), true);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    /// <summary>
    /// Non-owning wrapper: disposing it only zeroes its handle and never deletes the element, which
    /// stays in the vector.
    /// </summary>
    private ColorConvertActions getitem(int index) {
      ColorConvertActions ret = new ColorConvertActions(PDFLPINVOKE.ColorConvertActionsVector_getitem(swigCPtr, index), false);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    private void setitem(int index, ColorConvertActions val) {
      PDFLPINVOKE.ColorConvertActionsVector_setitem(swigCPtr, index, ColorConvertActions.getCPtr(val));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void AddRange(ColorConvertActionsVector values) {
      PDFLPINVOKE.ColorConvertActionsVector_AddRange(swigCPtr, ColorConvertActionsVector.getCPtr(values));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// A zero pointer from native code becomes null. Otherwise the caller receives a new owning
    /// vector that deletes its native storage when disposed or finalized.
    /// </summary>
    public ColorConvertActionsVector GetRange(int index, int count) {
      IntPtr cPtr = PDFLPINVOKE.ColorConvertActionsVector_GetRange(swigCPtr, index, count);
      ColorConvertActionsVector ret = (cPtr == IntPtr.Zero) ? null : new ColorConvertActionsVector(cPtr, true);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    public void Insert(int index, ColorConvertActions x) {
      PDFLPINVOKE.ColorConvertActionsVector_Insert(swigCPtr, index, ColorConvertActions.getCPtr(x));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void InsertRange(int index, ColorConvertActionsVector values) {
      PDFLPINVOKE.ColorConvertActionsVector_InsertRange(swigCPtr, index, ColorConvertActionsVector.getCPtr(values));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void RemoveAt(int index) {
      PDFLPINVOKE.ColorConvertActionsVector_RemoveAt(swigCPtr, index);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void RemoveRange(int index, int count) {
      PDFLPINVOKE.ColorConvertActionsVector_RemoveRange(swigCPtr, index, count);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// Static: it works on no vector of its own and returns a new owning vector, or null when
    /// native code returns a zero pointer.
    /// </summary>
    public static ColorConvertActionsVector Repeat(ColorConvertActions value, int count) {
      IntPtr cPtr = PDFLPINVOKE.ColorConvertActionsVector_Repeat(ColorConvertActions.getCPtr(value), count);
      ColorConvertActionsVector ret = (cPtr == IntPtr.Zero) ? null : new ColorConvertActionsVector(cPtr, true);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }

    public void Reverse() {
      PDFLPINVOKE.ColorConvertActionsVector_Reverse__SWIG_0(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void Reverse(int index, int count) {
      PDFLPINVOKE.ColorConvertActionsVector_Reverse__SWIG_1(swigCPtr, index, count);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    public void SetRange(int index, ColorConvertActionsVector values) {
      PDFLPINVOKE.ColorConvertActionsVector_SetRange(swigCPtr, index, ColorConvertActionsVector.getCPtr(values));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

  internal IntPtr getBase() {
    IntPtr ret = PDFLPINVOKE.ColorConvertActionsVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


  /// <summary>
  /// Walks the vector through its indexer, so each Current is a non-owning wrapper. Modification is
  /// detected only by comparing Count with the count taken in the constructor, so replacing an
  /// element without changing the count goes unseen.
  /// </summary>
  public sealed class ColorConvertActionsVectorEnumerator : System.Collections.Generic.IEnumerator<ColorConvertActions>
  {
    private ColorConvertActionsVector collectionRef;
    /// <summary>
    /// Set to -1 before the first MoveNext, and otherwise the index of currentObject.
    /// </summary>
    private int currentIndex;
    /// <summary>
    /// Null whenever there is no current element to return, including after any MoveNext that
    /// returned false.
    /// </summary>
    private object currentObject;
    private int currentSize;

    public ColorConvertActionsVectorEnumerator(ColorConvertActionsVector collection) 
    {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      // A snapshot of Count that MoveNext and Reset compare against to detect growth or shrinkage.
      currentSize = collectionRef.Count;
    }

    public ColorConvertActions Current 
    {
      get {
        // The checks run in this order, so before the first MoveNext the error is always
        // "Enumeration not started." whatever currentObject holds.
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (ColorConvertActions)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object System.Collections.IEnumerator.Current 
    {
      get {
        return Current;
      }
    }

    public bool MoveNext() 
    {
      int size = collectionRef.Count;
      // Example: with a snapshot of 3 and no change, the calls for indices 0, 1 and 2 succeed and
      // the fourth returns false. If one Add happens after the first step, size becomes 4, which
      // differs from 3, so the next call returns false without throwing.
      bool moveOkay = (currentIndex+1 < size) && (size == currentSize);
      if (moveOkay) 
      {
        currentIndex++;
        // Goes through the indexer, so each step makes one native getitem call and builds a fresh
        // wrapper.
        currentObject = collectionRef[currentIndex];
      } 
      else 
      {
        currentObject = null;
      }
      return moveOkay;
    }

    /// <summary>
    /// The index and current object are reset before the count check, so even when Reset throws the
    /// enumerator is back at its start. Its snapshot stays unchanged, so later MoveNext calls still
    /// fail.
    /// </summary>
    public void Reset() 
    {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) 
      {
        throw new InvalidOperationException("Collection modified.");
      }
    }

    /// <summary>
    /// The enumerator holds no native handle, so there is nothing to release. This only suppresses
    /// finalization.
    /// </summary>
    public void Dispose() {
      GC.SuppressFinalize(this);
    }
  }

  }
}
