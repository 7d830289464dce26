/*
 * A TextMarkupAnnotation subtype that adds no members of its own. It gets GenerateAppearance by
 * inheritance. Each level of the chain UnderlineAnnotation, TextMarkupAnnotation, Annotation keeps
 * its own handle. Disposal runs top-down through the chain, and only the first owning level runs
 * its delete call.
 */
namespace Dalrifen.PDFL {

public class UnderlineAnnotation : TextMarkupAnnotation {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The pointer is upcast twice: UnderlineAnnotation_SWIGUpcast gives the TextMarkupAnnotation
  /// constructor its pointer, and that constructor upcasts again for Annotation.
  /// </summary>
  internal UnderlineAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.UnderlineAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(UnderlineAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // An owning wrapper runs delete_UnderlineAnnotation and clears the flag, so
        // TextMarkupAnnotation.Dispose then only zeroes its handle without calling
        // delete_TextMarkupAnnotation.
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_UnderlineAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static UnderlineAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (UnderlineAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal UnderlineAnnotation(UnderlineAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    // The signifier type is Annotation's, since it is passed unchanged up through
    // TextMarkupAnnotation's constructor.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
