/*
 * Wraps a native color and exposes its color space. Like the other wrappers here, it frees the
 * native color only when it owns it, from Dispose or the finalizer.
 */
namespace Dalrifen.PDFL {

public class Color : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Color(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Color obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Color() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Clearing the owner flag before delete_Color and zeroing the handle afterwards make this method
  /// idempotent. The lock keeps two threads from both passing the owner check.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Color(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static Color ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Color)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The new wrapper takes rhs's place as owner. Both wrappers address the same native color, but
  /// only the new one can free it.
  /// </summary>
  internal Color(Color rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// The space arrives through the object factory, and the cast accepts any ColorSpace subclass,
  /// such as CalGrayColorSpace or CalRGBColorSpace. The exception check follows the retrieval.
  /// </summary>
  public ColorSpace Space {
    get {
      PDFLPINVOKE.Color_Space_get(swigCPtr);
      ColorSpace ret = (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
