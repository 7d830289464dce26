/*
 * Wraps a native PDFString as a PDFObject subclass. A public constructor builds one from a string,
 * a Document and two flags, and Value reads the text back natively on each call. Construction
 * follows the same path as the other wrappers: native creation, retrieval from SWIGObjectFactory,
 * then takeover of the retrieved handle.
 */
namespace Dalrifen.PDFL {

public class PDFString : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFString(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFString_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFString obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes through the PDFString entry point while owning, and clears the inherited flag before
  /// base.Dispose runs.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFString(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFString ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFString)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFString(PDFString rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    // A null rhs leaves a zero handle. Otherwise only the derived pointer is copied, and the base
    // constructor handles ownership.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// All four arguments go to new_PDFString in one call, and the two bool flags are interpreted
  /// natively. A native failure is rethrown only after the handle has been taken over.
  /// </summary>
  public PDFString(string arg0, Document arg1, bool arg2, bool arg3) : this(ConstructorRetrieve(PDFLPINVOKE.new_PDFString(arg0, Document.getCPtr(arg1), arg2, arg3)), PDFObject.InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public string Value {
    get {
      // The string comes from the native getter each time, and no copy is kept on the managed
      // side.
      string ret = PDFLPINVOKE.PDFString_Value_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
