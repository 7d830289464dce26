/*
 * Presents a native vector of Language values as an enumerable .NET list. Values cross the
 * boundary as int and are cast to and from the Language enum, so no element wrappers or element
 * ownership are involved. Every list operation passes the vector's handle to a native function and
 * then rethrows any exception the native side left pending. The nested enumerator snapshots the
 * count when created and stops once the count changes. Vectors from the public constructors and
 * those returned by GetRange and Repeat own their native storage.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

internal class LanguageVector : IDisposable, IEnumerable<Language> , IEnumerable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal LanguageVector(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(LanguageVector obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~LanguageVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// DisposeChildren is empty since elements are plain values. Ownership is dropped before the
  /// delete and the handle zeroed afterward, so a second call does nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
          DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LanguageVector(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Creates an empty owned vector through the parameterless constructor first, then appends each
  /// value in order; a null source throws only after that empty vector exists.
  /// </summary>
  public LanguageVector(IEnumerable<Language> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Language element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Same as the IEnumerable overload; chosen when the argument's static type implements
  /// ICollection, being the more specific match.
  /// </summary>
  public LanguageVector(ICollection<Language> c) : this() {
    if (c == null)
      throw new ArgumentNullException("c");
    foreach (Language element in c) {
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
  /// Get and set carry the value as int; the cast to Language does not check that the number is a
  /// defined member.
  /// </summary>
  public Language this[int index]  {
    get {
      return getitem(index);
    }
    set {
      setitem(index, value);
    }
  }

  /// <summary>
  /// Native sizes are uint and are cast to int.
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

  public void CopyTo(System.Array array, int arrayIndex) 
  {
    CopyTo(0, array, arrayIndex, this.Count);
  }

  /// <summary>
  /// All arguments are checked before any copy. With 4 elements, index 2 and count 2 pass (2 + 2 =
  /// 4) while count 3 fails. getitemcopy returns a plain value, so the array receives boxed
  /// Language values.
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
    return new LanguageVectorEnumerator(this);
  }

  IEnumerator<Language> IEnumerable<Language>.GetEnumerator() {
    return new LanguageVectorEnumerator(this);
  }

  // Type-safe enumerator
  /// Note that the IEnumerator documentation requires an InvalidOperationException to be thrown
  /// whenever the collection is modified. This has been done for changes in the size of the
  /// collection but not when one of the elements of the collection is modified as it is a bit
  /// tricky to detect unmanaged code that modifies the collection under our feet.
  public sealed class LanguageVectorEnumerator : IEnumerator<Language>, IEnumerator
  {
    private LanguageVector collectionRef;
    private int currentIndex;
    /// <summary>
    /// Boxed Language from the last successful MoveNext; null otherwise, which Current reports as a
    /// changed collection.
    /// </summary>
    private object currentObject;
    private int currentSize;

    public LanguageVectorEnumerator(LanguageVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    // Type-safe iterator Current
    public Language Current {
      // A boxed enum is never null after a successful MoveNext, so the third check fires only once
      // MoveNext has returned false, whether at the end or after a count change.
      get {
        if (currentIndex == -1)
          throw new InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new InvalidOperationException("Enumeration finished.");
        if (currentObject == null)
          throw new InvalidOperationException("Collection modified.");
        return (Language)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object IEnumerator.Current {
      get {
        return Current;
      }
    }

    /// <summary>
    /// Example: after an Add during enumeration the live count is one above the snapshot, so the
    /// next call returns false even though unread elements remain.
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
    /// Rewinds first, then throws if the count differs; the snapshot is not refreshed, so such an
    /// enumerator stays stopped.
    /// </summary>
    public void Reset() {
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) {
        throw new InvalidOperationException("Collection modified.");
      }
    }

    public void Dispose() {
        GC.SuppressFinalize(this);
    }
  }

  public void Clear() {
    PDFLPINVOKE.LanguageVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(Language x) {
    PDFLPINVOKE.LanguageVector_Add(swigCPtr, (int)x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.LanguageVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Public, while reserve is private; both pass the number unchanged to native code.
  /// </summary>
  public void resize(uint arg0) {
    PDFLPINVOKE.LanguageVector_resize(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.LanguageVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void reserve(uint n) {
    PDFLPINVOKE.LanguageVector_reserve(swigCPtr, n);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public LanguageVector() : this(PDFLPINVOKE.new_LanguageVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Asks native code for an owned vector, passing capacity through as an int.
  /// </summary>
  public LanguageVector(int capacity) : this(PDFLPINVOKE.new_LanguageVector__SWIG_1(capacity), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Both getitemcopy and getitem return the value itself; getitemcopy feeds CopyTo and getitem
  /// feeds the indexer.
  /// </summary>
  private Language getitemcopy(int index) {
    Language ret = (Language)PDFLPINVOKE.LanguageVector_getitemcopy(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private Language getitem(int index) {
    Language ret = (Language)PDFLPINVOKE.LanguageVector_getitem(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, Language val) {
    PDFLPINVOKE.LanguageVector_setitem(swigCPtr, index, (int)val);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddRange(LanguageVector values) {
    PDFLPINVOKE.LanguageVector_AddRange(swigCPtr, LanguageVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A zero pointer from native code yields null; otherwise the returned vector owns its storage.
  /// </summary>
  public LanguageVector GetRange(int index, int count) {
    IntPtr cPtr = PDFLPINVOKE.LanguageVector_GetRange(swigCPtr, index, count);
    LanguageVector ret = (cPtr == IntPtr.Zero) ? null : new LanguageVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, Language x) {
    PDFLPINVOKE.LanguageVector_Insert(swigCPtr, index, (int)x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, LanguageVector values) {
    PDFLPINVOKE.LanguageVector_InsertRange(swigCPtr, index, LanguageVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.LanguageVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.LanguageVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static: the value goes over as int together with count; a zero result yields null, otherwise
  /// the new vector is owned.
  /// </summary>
  public static LanguageVector Repeat(Language value, int count) {
    IntPtr cPtr = PDFLPINVOKE.LanguageVector_Repeat((int)value, count);
    LanguageVector ret = (cPtr == IntPtr.Zero) ? null : new LanguageVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.LanguageVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.LanguageVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRange(int index, LanguageVector values) {
    PDFLPINVOKE.LanguageVector_SetRange(swigCPtr, index, LanguageVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal IntPtr getBase() {
    IntPtr ret = PDFLPINVOKE.LanguageVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


}

}
