using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

/**
 * A PDF name, which is an atom whose valid characters
 * are defined by the PDF specification.
 */
public class PDFName : PDFObject {
  private HandleRef swigCPtr;

  /// <summary>
  /// The base stores the pointer upcast to PDFObject, which may differ from the PDFName pointer
  /// kept here for PDFName calls.
  /// </summary>
  internal PDFName(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.PDFName_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper becomes a zero handle, so native code receives a null pointer.
  /// </summary>
  internal static HandleRef getCPtr(PDFName obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {

          // Children are released only on an explicit Dispose, never from the finalizer.
          if (disposing)
            DisposeChildren();
          // This flag is shared with the base, so clearing it stops base.Dispose below from also
          // deleting the same native object.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFName(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The argument only forces the native constructor to run first; the wrapper itself comes from
  /// the object factory.
  /// </summary>
  new internal static PDFName ConstructorRetrieve(IntPtr ignored) {
    return (PDFName)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base takes over the ownership flag from rhs, leaving rhs as a non-owning wrapper.
  /// </summary>
  internal PDFName(PDFName rhs, PDFObject.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs != null) {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    } else {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    }
  }

  /**
   * Returns a \a std::string representation of the object. Passes in any
   * options specified when initializing PDFLib.
   *
   * @return A \c std::string representation of the PDF object.
   *
   * @par Note:
   * Due to a limitation in the current version of SWIG, \c const version of
   * \c ToString() conflicts with the non-const version and must be removed.
   *
   * @see GetString()
   */
  public override string ToString() { string ret = PDFLPINVOKE.PDFName_ToString(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /**
   * Constructor, creates a PDF name object of form /nameString.
   * @param value Name string for the name object.
   * @param doc The document to associate the name with.
   * @param indirect \c True if the name is an indirect object.
   */
  public PDFName(string value, Document doc, bool indirect) : this(PDFName.ConstructorRetrieve(PDFLPINVOKE.new_PDFName__SWIG_0(value, Document.getCPtr(doc), indirect)), default(PDFObject.InternalConstruct)) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /**
   * Constructor, creates a PDF name object of form /nameString.
   * @param value Name string for the name object.
   * @param docFromObj The document to associate the name with.
   * @param indirect \c True if the name is an indirect object.
   */
  public PDFName(string value, PDFObject docFromObj, bool indirect) : this(PDFName.ConstructorRetrieve(PDFLPINVOKE.new_PDFName__SWIG_1(value, PDFObject.getCPtr(docFromObj), indirect)), default(PDFObject.InternalConstruct)) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  private void DisposeChildren() {
    PDFLPINVOKE.PDFName_DisposeChildren(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /**
   * Returned in unicode normalized form.
   */
  public string Value { get { string ret = PDFLPINVOKE.PDFName_Value_get(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }

}
}
