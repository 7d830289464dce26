/*
 * Wraps a native form as an Element subclass that keeps its own pointer and exposes the form's
 * Content wrapper.
 */
namespace Dalrifen.PDFL {

public class Form : Element {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// Element gets the Form_SWIGUpcast result; swigCPtr keeps the original cPtr, which delete_Form
  /// and Form_Content_get use.
  /// </summary>
  internal Form(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Form_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Form obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes the form when owned and clears swigCMemOwn before base.Dispose, which then runs with
  /// ownership false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Form(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static Form ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal Form(Form rhs, Element.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public Content Content {
    get {
      // Each read makes a native call and returns whatever SWIGObjectFactory.Retrieve yields after
      // it, cast to Content.
      PDFLPINVOKE.Form_Content_get(swigCPtr);
      Content ret = (Content)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
