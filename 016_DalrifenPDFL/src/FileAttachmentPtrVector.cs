/*
 * Wraps a native vector of FileAttachment handles as a managed list-like collection. Its only
 * state is a HandleRef to the native vector and an ownership flag. Every list operation passes
 * that handle to a PDFLPINVOKE entry point and then checks the pending-exception slot, so an error
 * recorded during the native call is thrown as a managed exception right after it. The public
 * constructors create and own a native vector, and GetRange and Repeat wrap newly returned vectors
 * as owners too. The nested enumerator reads items by index through the indexer and treats a
 * change in Count as a modification.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

internal class FileAttachmentPtrVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<FileAttachment>, global::System.Collections.IEnumerable {
  /// <summary>
  /// HandleRef, rather than a bare IntPtr, keeps this wrapper reachable while a native call that
  /// receives it is running, so the finalizer cannot delete the vector mid-call; Dispose replaces
  /// it with a zero handle.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper is responsible for deleting the native vector; Dispose clears it before
  /// the delete, so the delete runs at most once.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Ownership is whatever the caller passes: true only when nothing else will free the native
  /// vector.
  /// </summary>
  internal FileAttachmentPtrVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FileAttachmentPtrVector obj) {
    // A null wrapper maps to a zero handle, so native calls receive a null pointer instead of a
    // NullReferenceException being raised here.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~FileAttachmentPtrVector() {
    // The finalizer passes false, so DisposeChildren is skipped on this path.
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Locking on the instance serializes concurrent calls; after the first run the handle is zero,
  /// so later calls do nothing, and a non-owning wrapper only drops its handle without deleting the
  /// native vector.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            // DisposeChildren has an empty body in this class, so explicit disposal and
            // finalization release the same native memory.
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FileAttachmentPtrVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }
  /// <summary>
  /// this() first creates an empty owned native vector, so a null argument is rejected only after
  /// that vector exists; elements are then appended one Add at a time in enumeration order.
  /// </summary>
  public FileAttachmentPtrVector(global::System.Collections.Generic.IEnumerable<FileAttachment> c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (FileAttachment element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Takes the same path as the IEnumerable overload, one Add per element in the collection's own
  /// order.
  /// </summary>
  public FileAttachmentPtrVector(global::System.Collections.Generic.ICollection<FileAttachment> c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (FileAttachment element in c) {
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
  /// Reads go through getitem and writes through setitem, each passing the index to native code
  /// unchanged; no bounds check happens on the managed side.
  /// </summary>
  public FileAttachment this[int index]  {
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

  internal global::System.IntPtr Base {
    get {
      return getBase();
    }
  }

  /// <summary>
  /// Count is fetched from native code on every read and never cached; the enumerator relies on
  /// this to notice additions or removals.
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

  public void CopyTo(System.Array array)
  {
    CopyTo(0, array, 0, this.Count);
  }

  public void CopyTo(System.Array array, int arrayIndex)
  {
    CopyTo(0, array, arrayIndex, this.Count);
  }

  /// <summary>
  /// Checks run in order: null array, three negative arguments, multi-dimensional array, then the
  /// range fit. With Count 5, index 2 and count 3, the test 2+3 &gt; 5 is false, so items 2, 3 and
  /// 4 land at array[arrayIndex] onward; index 3 with count 3 gives 6 &gt; 5 and throws
  /// ArgumentException. A count of 0 copies nothing but still needs a non-null one-dimensional
  /// array.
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
    // Items come from getitemcopy, not the getitem the indexer uses, and are stored with
    // Array.SetValue, which throws if the array's element type cannot hold a FileAttachment.
    for (int i=0; i<count; i++)
      array.SetValue(getitemcopy(index+i), arrayIndex+i);
  }

  /// <summary>
  /// Both enumerator interfaces return the same nested enumerator type, which snapshots Count when
  /// it is created.
  /// </summary>
  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return new FileAttachmentPtrVectorEnumerator(this);
  }

  global::System.Collections.Generic.IEnumerator<FileAttachment> global::System.Collections.Generic.IEnumerable<FileAttachment>.GetEnumerator() {
    return new FileAttachmentPtrVectorEnumerator(this);
  }

  public void Clear() {
    PDFLPINVOKE.FileAttachmentPtrVector_Clear(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(FileAttachment x) {
    PDFLPINVOKE.FileAttachmentPtrVector_Add(swigCPtr, FileAttachment.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint size() {
    uint ret = PDFLPINVOKE.FileAttachmentPtrVector_size(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void resize(uint arg0) {
    PDFLPINVOKE.FileAttachmentPtrVector_resize(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private uint capacity() {
    uint ret = PDFLPINVOKE.FileAttachmentPtrVector_capacity(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void reserve(uint n) {
    PDFLPINVOKE.FileAttachmentPtrVector_reserve(swigCPtr, n);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The parameterless constructor owns the new native vector; the pending-exception check runs
  /// only after the chained constructor has stored the handle.
  /// </summary>
  public FileAttachmentPtrVector() : this(PDFLPINVOKE.new_FileAttachmentPtrVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The requested capacity is handed to native code as is.
  /// </summary>
  public FileAttachmentPtrVector(int capacity) : this(PDFLPINVOKE.new_FileAttachmentPtrVector__SWIG_1(capacity), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native result is turned into a managed object by FileAttachment.ConstructorRetrieve before
  /// the pending-exception check runs.
  /// </summary>
  private FileAttachment getitemcopy(int index) {
    FileAttachment ret = FileAttachment.ConstructorRetrieve(PDFLPINVOKE.FileAttachmentPtrVector_getitemcopy(swigCPtr, index));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private FileAttachment getitem(int index) {
    FileAttachment ret = FileAttachment.ConstructorRetrieve(PDFLPINVOKE.FileAttachmentPtrVector_getitem(swigCPtr, index));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void setitem(int index, FileAttachment val) {
    PDFLPINVOKE.FileAttachmentPtrVector_setitem(swigCPtr, index, FileAttachment.getCPtr(val));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// AddRange, InsertRange and SetRange pass the other vector's handle; a null argument becomes a
  /// zero handle through getCPtr.
  /// </summary>
  public void AddRange(FileAttachmentPtrVector values) {
    PDFLPINVOKE.FileAttachmentPtrVector_AddRange(swigCPtr, FileAttachmentPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A zero pointer from native code yields null; otherwise the new wrapper owns the returned
  /// vector, which is released when the caller disposes it or when it is finalized.
  /// </summary>
  public FileAttachmentPtrVector GetRange(int index, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.FileAttachmentPtrVector_GetRange(swigCPtr, index, count);
    FileAttachmentPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new FileAttachmentPtrVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Insert(int index, FileAttachment x) {
    PDFLPINVOKE.FileAttachmentPtrVector_Insert(swigCPtr, index, FileAttachment.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void InsertRange(int index, FileAttachmentPtrVector values) {
    PDFLPINVOKE.FileAttachmentPtrVector_InsertRange(swigCPtr, index, FileAttachmentPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveAt(int index) {
    PDFLPINVOKE.FileAttachmentPtrVector_RemoveAt(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveRange(int index, int count) {
    PDFLPINVOKE.FileAttachmentPtrVector_RemoveRange(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static because it builds a fresh native vector from one value; ownership follows the same rule
  /// as GetRange.
  /// </summary>
  public static FileAttachmentPtrVector Repeat(FileAttachment value, int count) {
    global::System.IntPtr cPtr = PDFLPINVOKE.FileAttachmentPtrVector_Repeat(FileAttachment.getCPtr(value), count);
    FileAttachmentPtrVector ret = (cPtr == global::System.IntPtr.Zero) ? null : new FileAttachmentPtrVector(cPtr, true);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Reverse() {
    PDFLPINVOKE.FileAttachmentPtrVector_Reverse__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Reverse(int index, int count) {
    PDFLPINVOKE.FileAttachmentPtrVector_Reverse__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRange(int index, FileAttachmentPtrVector values) {
    PDFLPINVOKE.FileAttachmentPtrVector_SetRange(swigCPtr, index, FileAttachmentPtrVector.getCPtr(values));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Returns a raw native address; it is internal and reached from outside only through the Base
  /// property.
  /// </summary>
  internal global::System.IntPtr getBase() {
    global::System.IntPtr ret = PDFLPINVOKE.FileAttachmentPtrVector_getBase(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


  /// <summary>
  /// Walks the owning vector by index through its indexer, so each step makes a native call; it
  /// holds no native resources of its own.
  /// </summary>
  public sealed class FileAttachmentPtrVectorEnumerator : global::System.Collections.Generic.IEnumerator<FileAttachment>, global::System.Collections.IEnumerator, global::System.IDisposable {
    private FileAttachmentPtrVector collectionRef;
    private int currentIndex;
    private object currentObject;
    /// <summary>
    /// Count captured at construction; MoveNext and Reset compare the live Count against it to
    /// detect additions or removals.
    /// </summary>
    private int currentSize;
    public FileAttachmentPtrVectorEnumerator(FileAttachmentPtrVector collection) {
      collectionRef = collection;
      currentIndex = -1;
      currentObject = null;
      currentSize = collectionRef.Count;
    }

    public void Dispose() {
      // There is nothing to release, so suppressing finalization is the only action.
      global::System.GC.SuppressFinalize(this);;
    }

    // Type-safe enumerator Current
    public FileAttachment Current {
      get {
        // Before the first MoveNext the index is -1, so reading Current throws.
        if (currentIndex == -1)
          throw new global::System.InvalidOperationException("Enumeration not started.");
        if (currentIndex > currentSize - 1)
          throw new global::System.InvalidOperationException("Enumeration finished.");
        // A failed MoveNext clears currentObject, so Current throws here once a move has failed.
        if (currentObject == null)
          throw new global::System.InvalidOperationException("Collection modified.");
        return (FileAttachment)currentObject;
      }
    }

    // Type-unsafe IEnumerator.Current
    object global::System.Collections.IEnumerator.Current {
      get {
        return Current;
      }
    }

    public bool MoveNext() {
      // This local shadows the snapshot field with the live Count. With three items, successive
      // calls move to indexes 0, 1 and 2, and the fourth finds 3 < 3 false and returns false. If
      // an item was added or removed since creation, the count mismatch stops the walk even when
      // more items remain.
      int currentSize = collectionRef.Count;
      bool moveOkay = (currentIndex+1 < currentSize) && (currentSize == this.currentSize);
      if (moveOkay) {
        currentIndex++;
        currentObject = collectionRef[currentIndex];
        return moveOkay;
      } else {
        currentObject = null;
        return moveOkay;
      }
    }

    public void Reset() {
      // Rewinds to before the first item, then throws if Count differs from the snapshot; the
      // snapshot is never refreshed, so a resized collection cannot be walked again with this
      // enumerator.
      currentIndex = -1;
      currentObject = null;
      if (collectionRef.Count != currentSize) {
        throw new global::System.InvalidOperationException("Collection modified.");
      }
    }
  }

}
}
