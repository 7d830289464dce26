/*
 * Wraps a native PDFStream as a PDFObject subclass. It keeps its own pointer alongside the upcast
 * one held by the base. Dict and Length are read through native getters on every access. Dict is
 * not taken from the native call's return value but fetched from SWIGObjectFactory afterwards, the
 * same way the constructors get their wrapper. Disposal deletes through the PDFStream entry point
 * and then hands on to base.Dispose.
 */
namespace Dalrifen.PDFL {

public class PDFStream : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFStream(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFStream_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFStream obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// The inherited swigCMemOwn is cleared here before base.Dispose runs.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFStream(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFStream ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFStream)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFStream(PDFStream rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public PDFDict Dict {
    get {
      // The native getter leaves the result wrapper in SWIGObjectFactory, and its return value is
      // not used.
      PDFLPINVOKE.PDFStream_Dict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      // The check runs after the retrieve, so a native failure is thrown even though a wrapper was
      // already taken out of the factory.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public int Length {
    get {
      // Read from the native side on each access, not cached.
      int ret = PDFLPINVOKE.PDFStream_Length_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
