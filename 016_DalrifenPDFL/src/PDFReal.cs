/*
 * Wraps a native PDFReal as a PDFObject. The base class receives the pointer converted by
 * PDFReal_SWIGUpcast, while this class keeps the original pointer for its own delete call. It adds
 * nothing beyond creation, handle access and disposal.
 */
namespace Dalrifen.PDFL {

public class PDFReal : PDFObject {
  /// <summary>
  /// Kept apart from the base class handle, which holds the upcast pointer.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFReal(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFReal_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFReal obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes through the PDFReal entry point while swigCMemOwn is set. It clears that inherited
  /// flag, so the flag is already false when base.Dispose runs.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFReal(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFReal ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFReal)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFReal(PDFReal rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    // Ownership handling is left to the base constructor. Only the derived handle is copied here,
    // or zeroed when rhs is null.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
