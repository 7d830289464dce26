/*
 * Wraps a native PDF array as a PDFObject subclass and exposes its length and element access. Each
 * call goes to PDFLPINVOKE and then rethrows any exception the native side left pending. Dispose
 * deletes through the array pointer when owned and then calls PDFObject's Dispose.
 */
namespace Dalrifen.PDFL {

public class PDFArray : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFArray(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFArray_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFArray obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFArray(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      // swigCMemOwn, inherited from PDFObject, is already false at this point when this wrapper
      // did the delete.
      base.Dispose(disposing);
    }
  }

  internal static PDFArray ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFArray)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFArray(PDFArray rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public int Length {
    get {
      int ret = PDFLPINVOKE.PDFArray_Length_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The native call's return value is not used. The element arrives as a wrapper from
  /// SWIGObjectFactory.Retrieve and is cast to PDFObject, and the pending-exception check comes
  /// after retrieval.
  /// </summary>
  public PDFObject Get(int i) {
    PDFLPINVOKE.PDFArray_Get(swigCPtr, i);
    PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}

}
