/*
 * Gives indexed and enumerable read access to a native list of image-data objects. Count and the
 * indexer each make one PDFLPINVOKE call and then throw any error the native side left pending.
 * Enumeration is built from those two members, so every item costs native calls. Dispose and the
 * finalizer delete the native list only when this wrapper owns it.
 */
namespace Dalrifen.PDFL {

internal class ImageDataVector : global::System.IDisposable, global::System.Collections.Generic.IEnumerable<ImageData> {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal ImageDataVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ImageDataVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~ImageDataVector() {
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
          PDFLPINVOKE.delete_ImageDataVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  global::System.Collections.Generic.IEnumerator<ImageData> global::System.Collections.Generic.IEnumerable<ImageData>.GetEnumerator() {
    // Count is read again on every pass, so the loop stops at whatever size the native list has at
    // that moment. An empty list yields nothing.
    for (int i = 0; i < Count; i++) {
      yield return this[i];
    }
  }

  global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() {
    return ((global::System.Collections.Generic.IEnumerable<ImageData>)this).GetEnumerator();
  }

  public int Count {
    get {
      int ret = PDFLPINVOKE.ImageDataVector_Count_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public ImageData this[int index] {
    get {
      // The native call's own result is not used. The element is taken from the object factory and
      // cast to ImageData.
      PDFLPINVOKE.ImageDataVector_getitem(swigCPtr, index);
      ImageData ret = (ImageData)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
