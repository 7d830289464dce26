/*
 * Presents a native vector of LanguageSetting objects as an enumerable .NET list. Each list
 * operation passes the vector's handle to a native function and then rethrows any exception the
 * native side left pending. Elements come back in two ways: the indexer and the enumerator give
 * non-owning wrappers from getitem, while CopyTo gives owning wrappers from getitemcopy. The
 * nested enumerator snapshots the count when created and stops once the count changes. Vectors
 * built by the public constructors and those returned by GetRange and Repeat own their native
 * storage.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

internal class LanguageSettingVector : IDisposable, IEnumerable<LanguageSetting> , IEnumerable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal LanguageSettingVector(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(LanguageSettingVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~LanguageSettingVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// DisposeChildren is empty, so elements get no separate release here. Ownership is dropped
  /// before the native delete and the handle is zeroed afterward, so a second call does nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
          DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LanguageSettingVector(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The parameterless constructor runs first and creates an empty owned vector; then each element
  /// is appended in enumeration order through Add. A null source throws only after that empty
  /// vector exists.
  /// </summary>
  public LanguageSettingVector(IEnumerable<LanguageSetting> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (LanguageSetting element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Behaves like the IEnumerable overload; C# picks this one when the argument's static type
  /// implements ICollection, since it is the more specific match.
  /// </summary>
  public LanguageSettingVector(ICollection<LanguageSetting> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (LanguageSetting element in c) {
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
  /// Each get wraps the native element in a new LanguageSetting created as non-owning. Set passes the
  /// element's pointer, or zero for null.
  /// </summary>
  public LanguageSetting this[int index]  {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  /// <summary>
  /// Capacity and Count come back from native code as uint and are cast to int.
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

  public void CopyTo(System.Array array) 
  {
    CopyTo(0, array, 0, this.Count);
  }

  /// <summary>
  /// Copies every element, starting at element 0, into array positions from arrayIndex on.
  /// </summary>
  public void CopyTo(System.Array array, int arrayIndex) 
  {
    CopyTo(0, array, arrayIndex, this.Count);
  }

  /// <summary>
  /// Every argument is checked before anything is copied, so a failing check leaves the array
  /// untouched. For example, with 3 elements, index 1 and count 2 pass (1 + 2 = 3) while count 3
  /// fails. Each copied element is a new owning wrapper from getitemcopy.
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

  IEnumerator IEnumerable.GetEnumerator() {
    return new LanguageSettingVectorEnumerator(this);
  }

  IEnumerator<LanguageSetting> IEnumerable<LanguageSetting>.GetEnumerator() {
    return new LanguageSettingVectorEnumerator(this);
  }

  // Type-safe enumerator
  /// Note that the IEnumerator documentation requires an InvalidOperationException to be thrown
  /// whenever the collection is modified. This has been done for changes in the size of the
  /// collection but not when one of the elements of the collection is modified as it is a bit
  /// tricky to detect unmanaged code that modifies the collection under our feet.
  public sealed class LanguageSettingVectorEnumerator : IEnumerator<LanguageSetting>, IEnumerator
  {
    private LanguageSettingVector collectionRef;
    /// <summary>
    /// Stays -1 before the first MoveNext and after Reset.
    /// </summary>
    private int currentIndex;
    /// <summary>
    /// Holds the wrapper read at currentIndex; null before the first successful MoveNext and after
    /// any MoveNext that returns false.
    /// </summary>
    private object currentObject;
    /// <summary>
    /// Count captured at creation; MoveNext and Reset compare the live count against it to detect
    /// elements added or removed.
    /// </summary>
    private int currentSize;

    public LanguageSettingVectorEnumerator(LanguageSettingVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    // Type-safe iterator Current
    public LanguageSetting Current {
      // Checks run in order: not started, past the end, then no current object. Once MoveNext has
      // returned false, currentObject is null, so the third check fires whether the end was
      // reached or the count changed.
      get {
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (LanguageSetting)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object IEnumerator.Current {
      get {
        return Current;
      }
    }

    /// <summary>
    /// Advances only while the next index is in range and the live count still equals the snapshot.
    /// With 2 elements, two calls return true (indexes 0 and 1) and the third returns false because
    /// 2 &lt; 2 fails. Each element is read through the indexer, so it is a non-owning wrapper.
    /// </summary>
    public bool MoveNext() {
      int size = collectionRef.Count;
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

    /// <summary>
    /// Rewinds before comparing counts, and never refreshes the snapshot, so after a count change
    /// Reset keeps throwing and MoveNext keeps returning false.
    /// </summary>
    public void Reset() {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) {
        throw new InvalidOperationException("Collection modified.");
      }
    }

    /// <summary>
    /// Holds no native resource; it only suppresses finalization.
    /// </summary>
    public void Dispose() {
        GC.SuppressFinalize(this);
    }
  }

  public void Clear() {
    PDFLPINVOKE.LanguageSettingVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Passes the element's native pointer, or zero for null; the wrapper's own ownership flag is
  /// left as it was.
  /// </summary>
  public void Add(LanguageSetting x) {
    PDFLPINVOKE.LanguageSettingVector_Add(swigCPtr, LanguageSetting.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.LanguageSettingVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.LanguageSettingVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public LanguageSettingVector() : this(PDFLPINVOKE.new_LanguageSettingVector(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Wraps the returned pointer as owning, so this wrapper deletes it on Dispose or finalization.
  /// </summary>
  private LanguageSetting getitemcopy(int index) {
    LanguageSetting ret = new LanguageSetting(PDFLPINVOKE.LanguageSettingVector_getitemcopy(swigCPtr, index), true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private LanguageSetting getitem(int index) {
    // Wraps the returned pointer as non-owning, so this wrapper never deletes it.
    LanguageSetting ret = new LanguageSetting(PDFLPINVOKE.LanguageSettingVector_getitem(swigCPtr, index), false);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, LanguageSetting val) {
    PDFLPINVOKE.LanguageSettingVector_setitem(swigCPtr, index, LanguageSetting.getCPtr(val));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Passes the other vector's handle, or zero when values is null; the append itself happens in
  /// native code.
  /// </summary>
  public void AddRange(LanguageSettingVector values) {
    PDFLPINVOKE.LanguageSettingVector_AddRange(swigCPtr, LanguageSettingVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A zero pointer from native code yields null instead of a wrapper; otherwise the returned
  /// vector owns its storage. The pending-exception check runs after the wrapper is built, so on
  /// error that wrapper is left to its finalizer.
  /// </summary>
  public LanguageSettingVector GetRange(int index, int count) {
    IntPtr cPtr = PDFLPINVOKE.LanguageSettingVector_GetRange(swigCPtr, index, count);
    LanguageSettingVector ret = (cPtr == IntPtr.Zero) ? null : new LanguageSettingVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, LanguageSetting x) {
    PDFLPINVOKE.LanguageSettingVector_Insert(swigCPtr, index, LanguageSetting.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, LanguageSettingVector values) {
    PDFLPINVOKE.LanguageSettingVector_InsertRange(swigCPtr, index, LanguageSettingVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.LanguageSettingVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.LanguageSettingVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static: passes value's pointer, or zero for null, with count; a zero result yields null,
  /// otherwise the new vector is owned.
  /// </summary>
  public static LanguageSettingVector Repeat(LanguageSetting value, int count) {
    IntPtr cPtr = PDFLPINVOKE.LanguageSettingVector_Repeat(LanguageSetting.getCPtr(value), count);
    LanguageSettingVector ret = (cPtr == IntPtr.Zero) ? null : new LanguageSettingVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.LanguageSettingVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.LanguageSettingVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRange(int index, LanguageSettingVector values) {
    PDFLPINVOKE.LanguageSettingVector_SetRange(swigCPtr, index, LanguageSettingVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal IntPtr getBase() {
    IntPtr ret = PDFLPINVOKE.LanguageSettingVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


}

}
