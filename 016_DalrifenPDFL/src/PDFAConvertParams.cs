/*
 * Wraps a native parameter set for PDF/A conversion that callers can create directly. The public
 * constructor asks the native side for a new object, gets its wrapper from the factory, then moves
 * that wrapper's pointer and ownership into the instance being built. Settings are written
 * straight to the native object through set-only properties.
 */
namespace Dalrifen.PDFL {

public class PDFAConvertParams : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal PDFAConvertParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFAConvertParams obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PDFAConvertParams() {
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
          PDFLPINVOKE.delete_PDFAConvertParams(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static PDFAConvertParams ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFAConvertParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFAConvertParams(PDFAConvertParams rhs, InternalConstruct signifier) {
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
  /// new_PDFAConvertParams runs first as the argument, ConstructorRetrieve then returns the factory
  /// wrapper, and this(...) takes its ownership, leaving the temporary wrapper without it. A native
  /// error recorded during these steps is thrown only after all of them.
  /// </summary>
  public PDFAConvertParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_PDFAConvertParams()), InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Only a setter exists, so the value cannot be read back through this wrapper.
  /// </summary>
  public bool AbortIfXFAIsPresent {
    set {
      PDFLPINVOKE.PDFAConvertParams_AbortIfXFAIsPresent_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

}

}
