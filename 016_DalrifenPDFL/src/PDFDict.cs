/*
 * Wraps a native PDF dictionary that can be created in a Document, read by PDFName or string key,
 * listed, and changed by Put and Remove. Every member calls PDFLPINVOKE and then rethrows an
 * exception the native side left pending. Object-valued results come back through
 * SWIGObjectFactory.Retrieve rather than from the call's return value. Wrapper arguments are
 * passed with getCPtr, so a null argument reaches native code as a zero pointer.
 */
namespace Dalrifen.PDFL {

public class PDFDict : PDFObject {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal PDFDict(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFDict_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFDict obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFDict(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static PDFDict ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal PDFDict(PDFDict rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public global::System.Collections.Generic.IList<PDFObject> Keys {
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.PDFDict_Keys_get(swigCPtr);
      if (cPtr != global::System.IntPtr.Zero) {
        // The vector wrapper is made owner (true), so leaving the using block deletes the native
        // vector. The keys are first copied into a new managed List, which callers can change
        // without affecting the dictionary.
        using (PDFObjectPtrVector vec = new PDFObjectPtrVector(cPtr, true)) {
          if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
          return new global::System.Collections.Generic.List<PDFObject>(vec);
        }
      }
      // Reached only when the native call gave a zero pointer; the result is then null, not an
      // empty list.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return null;
    }
  }

  public PDFObject Get(PDFName arg0) {
    // The lookup result is not returned by this call; it is collected from the factory on the next
    // line.
    PDFLPINVOKE.PDFDict_Get__SWIG_0(swigCPtr, PDFName.getCPtr(arg0));
    PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public PDFObject Get(string arg0) {
    PDFLPINVOKE.PDFDict_Get__SWIG_1(swigCPtr, arg0);
    PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The string-key overload takes only a PDFString value; other value types go through the PDFName
  /// overload.
  /// </summary>
  public void Put(string arg0, PDFString arg1) {
    PDFLPINVOKE.PDFDict_Put__SWIG_0(swigCPtr, arg0, PDFString.getCPtr(arg1));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Put(PDFName arg0, PDFObject arg1) {
    PDFLPINVOKE.PDFDict_Put__SWIG_1(swigCPtr, PDFName.getCPtr(arg0), PDFObject.getCPtr(arg1));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Remove(string arg0) {
    PDFLPINVOKE.PDFDict_Remove(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The Document handle and the flag go to new_PDFDict. ConstructorRetrieve then returns the
  /// factory's wrapper, which is passed with the signifier to the transfer constructor so that this
  /// instance takes its place.
  /// </summary>
  public PDFDict(Document arg0, bool arg1) : this(ConstructorRetrieve(PDFLPINVOKE.new_PDFDict(Document.getCPtr(arg0), arg1)), PDFObject.InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
