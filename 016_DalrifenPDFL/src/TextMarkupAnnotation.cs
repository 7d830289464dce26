/*
 * An Annotation subtype for text markup whose GenerateAppearance returns a Form produced natively.
 * The base is built from the pointer given by TextMarkupAnnotation_SWIGUpcast, and this class
 * keeps the unconverted pointer. Disposal runs this level's delete call when owning, clears the
 * shared flag and zeroes this handle, then passes control to Annotation's Dispose.
 */
namespace Dalrifen.PDFL {

public class TextMarkupAnnotation : Annotation {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base constructor receives the upcast pointer and the ownership flag; this level keeps the
  /// original cPtr for its own native calls.
  /// </summary>
  internal TextMarkupAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.TextMarkupAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(TextMarkupAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_TextMarkupAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static TextMarkupAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (TextMarkupAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal TextMarkupAnnotation(TextMarkupAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// Virtual, so subtypes can replace it; UnderlineAnnotation inherits it unchanged.
  /// </summary>
  public virtual Form GenerateAppearance() {
    PDFLPINVOKE.TextMarkupAnnotation_GenerateAppearance(swigCPtr);
    // The Form comes from the object factory, not from the native call's return. A non-Form object
    // there makes the cast throw before the pending-exception check runs.
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}

}
