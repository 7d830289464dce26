/*
 * Wraps a native PDF boolean object as a read-only PDFObject subclass. Its own handle points at
 * the boolean, while the base receives the pointer produced by PDFBoolean_SWIGUpcast. Dispose
 * deletes through the boolean pointer when the inherited ownership flag is set, clearing that flag
 * first, and then calls the base Dispose.
 */
namespace Dalrifen.PDFL {

public class PDFBoolean : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFBoolean(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFBoolean_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFBoolean obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFBoolean(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFBoolean ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFBoolean)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFBoolean(PDFBoolean rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// Each read asks the native object afresh, so the value is not cached in the wrapper, and a
  /// pending native error is thrown instead of a value being returned.
  /// </summary>
  public bool Value {
    get {
      bool ret = PDFLPINVOKE.PDFBoolean_Value_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
