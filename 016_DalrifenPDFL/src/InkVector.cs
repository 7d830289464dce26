/*
 * Provides a list of Ink values held in native memory, with element access, range operations and
 * enumeration done through native calls on one handle. Reads through the indexer return wrappers
 * that do not own their native element, while CopyTo fetches owned copies, so ownership depends on
 * the access path. The enumerator records the count when it is created and stops as soon as the
 * native count differs. Native calls behind the members rethrow any exception the native side left
 * pending. Disposal deletes the native vector only if this wrapper owns it.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

namespace Dalrifen.PDFL {
internal class InkVector : IDisposable, IEnumerable<Ink>
 {
  private HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native vector. The parameterless constructor sets it,
  /// as do the vectors returned by GetRange and Repeat.
  /// </summary>
  protected bool swigCMemOwn;

  internal InkVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(InkVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~InkVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The flag is cleared before delete_InkVector so a repeated call only zeroes the handle;
  /// DisposeChildren does nothing in this class.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_InkVector(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

/// <summary>
/// Chains to the parameterless constructor, which creates an owned empty native vector, then
/// appends each element through Add. A null source throws ArgumentNullException.
/// </summary>
public InkVector(IEnumerable<Ink> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Ink element in c) {
      this.Add(element);
    }
  }

  public InkVector(ICollection<Ink> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Ink element in c) {
      this.Add(element);
    }
  }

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
  /// The getter returns a wrapper that does not own the native element, so it is tied to this
  /// vector's storage; the setter passes the value's handle to the native side.
  /// </summary>
  public Ink this[int index]  {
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

  internal IntPtr Base {
    get {
      return getBase();
    }
  }

  public int Count {
    get {
      // The native size is unsigned and is cast to int.
      return (int)size();
    }
  }

  public bool IsSynchronized {
    get {
      return false;
    }
  }

  public void CopyTo(System.Array array)
  {
    CopyTo(0, array, 0, this.Count);
  }

  public void CopyTo(System.Array array, int arrayIndex)
  {
    CopyTo(0, array, arrayIndex, this.Count);
  }

  /// <summary>
  /// Checks all bounds before copying. With Count 5, index 3 and count 3, 3+3 is 6, which is above
  /// 5, so ArgumentException is thrown and nothing is copied. Each copied element is an owned copy
  /// from getitemcopy, not a view into the vector.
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
    return new InkVectorEnumerator(this);
  }

  IEnumerator<Ink> IEnumerable<Ink>.GetEnumerator() {
    return new InkVectorEnumerator(this);
  }

  /// <summary>
  /// Elements are read through the indexer, so each Current is a non-owning wrapper.
  /// </summary>
  public sealed class InkVectorEnumerator : IEnumerator<Ink>
  {
    private InkVector collectionRef;
    private int currentIndex;
    private object currentObject; 
    private int currentSize;

    public InkVectorEnumerator(InkVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      // The count taken here is compared with the live count on every MoveNext to detect changes.
      currentSize = collectionRef.Count;
    }

    // Type-safe iterator Current
    public Ink Current {
      get {
        // Current throws before the first MoveNext and after MoveNext has returned false, because
        // currentObject is then null.
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (Ink)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object IEnumerator.Current {
      get {
        return Current;
      }
    }

    public bool MoveNext() {
      int size = collectionRef.Count;
      // Example: created over 3 elements, after one Add the native size is 4 and no longer equals
      // currentSize, so MoveNext returns false even though currentIndex+1 is below 4.
      bool moveOkay = (currentIndex+1 < size) && (size == currentSize);
      if (moveOkay) {
        currentIndex++;
        currentObject = collectionRef[currentIndex];
        return true;
      } else {
        currentObject = null;
        return false;
      }
    }

    public void Reset() {
      currentIndex = -1;
      currentObject = null;
      // The position is rewound before the size check, so it is reset even when the exception is
      // thrown.
      if (collectionRef.Count != currentSize) {
        throw new InvalidOperationException("Collection modified.");
      }
    }
    
    public void Dispose() {
        GC.SuppressFinalize(this);
    }
  }

  public void Clear() {
    PDFLPINVOKE.InkVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void Add(Ink x) {
    PDFLPINVOKE.InkVector_Add(swigCPtr, Ink.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  private uint size() {
    uint ret = PDFLPINVOKE.InkVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.InkVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public InkVector() : this(PDFLPINVOKE.new_InkVector(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private Ink getitemcopy(int index) {
    // Passes true, so the caller owns the copied Ink and its Dispose deletes the copy.
    Ink ret = new Ink(PDFLPINVOKE.InkVector_getitemcopy(swigCPtr, index), true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private Ink getitem(int index) {
    // Passes false, so the wrapper points into the vector's storage and never deletes it.
    Ink ret = new Ink(PDFLPINVOKE.InkVector_getitem(swigCPtr, index), false);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, Ink val) {
    PDFLPINVOKE.InkVector_setitem(swigCPtr, index, Ink.getCPtr(val));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddRange(InkVector values) {
    PDFLPINVOKE.InkVector_AddRange(swigCPtr, InkVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public InkVector GetRange(int index, int count) {
    IntPtr cPtr = PDFLPINVOKE.InkVector_GetRange(swigCPtr, index, count);
    // A zero pointer becomes null; otherwise the caller receives a new vector that it owns.
    InkVector ret = (cPtr == IntPtr.Zero) ? null : new InkVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, Ink x) {
    PDFLPINVOKE.InkVector_Insert(swigCPtr, index, Ink.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void InsertRange(int index, InkVector values) {
    PDFLPINVOKE.InkVector_InsertRange(swigCPtr, index, InkVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void RemoveAt(int index) {
    PDFLPINVOKE.InkVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.InkVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public static InkVector Repeat(Ink value, int count) {
    IntPtr cPtr = PDFLPINVOKE.InkVector_Repeat(Ink.getCPtr(value), count);
    // Like GetRange, the result is either null or an owned vector that the caller must dispose.
    InkVector ret = (cPtr == IntPtr.Zero) ? null : new InkVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.InkVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void Reverse(int index, int count) {
    PDFLPINVOKE.InkVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public void SetRange(int index, InkVector values) {
    PDFLPINVOKE.InkVector_SetRange(swigCPtr, index, InkVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  internal IntPtr getBase() {
    // The address of the native element storage; it is exposed only internally through the Base
    // property.
    IntPtr ret = PDFLPINVOKE.InkVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}
}
