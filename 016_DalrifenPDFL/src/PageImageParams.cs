/*
 * Holds render settings for a page image on the native side. The public constructor creates the
 * object, and HorizontalResolution, VerticalResolution and ImageColorSpace write straight through
 * to it. The properties are write-only, so the values exist only natively and cannot be read back
 * here. Page.GetBitmap takes an instance and passes its handle to the native render.
 */
namespace Dalrifen.PDFL {

public class PageImageParams : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal PageImageParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PageImageParams obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PageImageParams() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Locked and idempotent. The native object is deleted once, and only while this wrapper owns it.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PageImageParams(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static PageImageParams ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PageImageParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PageImageParams(PageImageParams rhs, InternalConstruct signifier) {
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
  /// The native object is created first. Its wrapper is then retrieved and its handle and ownership
  /// taken over by this instance.
  /// </summary>
  public PageImageParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_PageImageParams()), InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public int HorizontalResolution {
    set {
      // Each set is a single native call with no range check here, so any int reaches the native
      // side.
      PDFLPINVOKE.PageImageParams_HorizontalResolution_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public int VerticalResolution {
    set {
      PDFLPINVOKE.PageImageParams_VerticalResolution_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public ColorSpace ImageColorSpace {
    set {
      // Only the color space's handle is passed. This wrapper keeps no managed reference to the
      // ColorSpace object.
      PDFLPINVOKE.PageImageParams_ImageColorSpace_set(swigCPtr, ColorSpace.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

}

}
