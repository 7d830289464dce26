/*
 * Exposes a native byte vector to managed code. Bytes go in one at a time through Add, and
 * CopyArray reads them back in one block from the vector's base address. Each native call is
 * followed by a pending-exception check.
 */
namespace Dalrifen.PDFL {

internal class ByteVector : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal ByteVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ByteVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~ByteVector() {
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
          PDFLPINVOKE.delete_ByteVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.ByteVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public global::System.IntPtr Base {
    get {
      global::System.IntPtr ret = PDFLPINVOKE.ByteVector_Base_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The owned, empty native vector from this() already exists when the null check throws. Each
  /// element is unboxed to byte, so a boxed int in c throws InvalidCastException.
  /// </summary>
  public ByteVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (byte element in c) {
      this.Add(element);
    }
  }

  public ByteVector() : this(PDFLPINVOKE.new_ByteVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Count and Base come from separate native calls. For Count 3, the array gets 3 slots and
  /// Marshal.Copy fills them from the 3 bytes starting at Base. Count 0 gives an empty array.
  /// </summary>
  public byte[] CopyArray() {
    byte[] arr = new byte[Count];
    global::System.Runtime.InteropServices.Marshal.Copy(Base, arr, 0, arr.Length);
    return arr;
  }

  public void Add(byte x) {
    PDFLPINVOKE.ByteVector_Add(swigCPtr, x);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
