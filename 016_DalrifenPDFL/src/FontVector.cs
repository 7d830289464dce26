/*
 * Wraps a native list of Font handles, created and owned by the public constructors and filled
 * through Add.
 */
namespace Dalrifen.PDFL {

internal class FontVector : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal FontVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FontVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~FontVector() {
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
          PDFLPINVOKE.delete_FontVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Enumerates c and adds each item: a null c throws ArgumentNullException, an empty c leaves the
  /// vector empty, and any item that is not a Font fails the foreach cast.
  /// </summary>
  public FontVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    foreach (Font element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Passes true, so this wrapper owns the new native vector and Dispose later deletes it.
  /// </summary>
  public FontVector() : this(PDFLPINVOKE.new_FontVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(Font x) {
    // Sends the Font's handle, or a zero handle for a null Font, then throws any pending native
    // exception.
    PDFLPINVOKE.FontVector_Add(swigCPtr, Font.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
