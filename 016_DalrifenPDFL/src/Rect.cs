/*
 * Wraps a native object behind a handle and exposes Width and Height as doubles read from native
 * code on every access. The native object is deleted on Dispose or finalization only while this
 * wrapper owns it. The InternalConstruct constructor moves that ownership to a new wrapper, and
 * ConstructorRetrieve returns an instance that SWIGObjectFactory supplies.
 */
namespace Dalrifen.PDFL {

public class Rect : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Rect(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Rect obj) {
    // A null Rect becomes a zero handle.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Rect() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Dispose and the finalizer share this path, and the disposing flag is not consulted. The handle
  /// is zeroed so a repeat call does nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Rect(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The pointer parameter is unused, and the factory's object is cast to Rect.
  /// </summary>
  internal static Rect ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// After the call both wrappers share the pointer, but deletion rights sit only with the new one.
  /// </summary>
  internal Rect(Rect rhs, InternalConstruct signifier) {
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

  public double Width {
    get {
      // Nothing is cached. Each read is a fresh native call followed by a pending-exception check.
      double ret = PDFLPINVOKE.Rect_Width_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public double Height {
    get {
      double ret = PDFLPINVOKE.Rect_Height_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
