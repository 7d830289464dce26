/*
 * Wraps a native PDF integer as a PDFObject subclass that exposes no value members of its own. It
 * keeps its own pointer beside the upcast one given to the base and deletes through its own
 * pointer on Dispose when the inherited flag is set. In the transfer constructor it passes rhs to
 * the base and copies the derived pointer of rhs itself.
 */
namespace Dalrifen.PDFL {

public class PDFInteger : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFInteger(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFInteger_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFInteger obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFInteger(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFInteger ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFInteger)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFInteger(PDFInteger rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    // A null rhs leaves a zero handle here.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
