using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public partial class PDFObject : IDisposable {
  private HandleRef swigCPtr;
  /// <summary>
  /// True only while this wrapper must delete the native object; derived wrappers share this flag.
  /// </summary>
  protected bool swigCMemOwn;

  internal PDFObject(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(PDFObject obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Passes false so DisposeChildren is never called from the finalizer thread.
  /// </summary>
  ~PDFObject() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The lock serializes a user Dispose against the finalizer. Zeroing the handle makes later calls
  /// no-ops, and a non-owning wrapper only drops its handle. If DisposeChildren throws, the flag
  /// stays set and the native object is not deleted.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {

          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFObject(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The argument is ignored: evaluating it runs the native call, which leaves the new wrapper with
  /// the object factory.
  /// </summary>
  static internal PDFObject ConstructorRetrieve(IntPtr ignored) {
    return (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Moves ownership: the new wrapper takes the handle and the flag, and rhs keeps the handle but
  /// no longer deletes the object.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  internal PDFObject(PDFObject rhs, InternalConstruct signifier) {
    if (rhs != null) {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    }
  }

  public override bool Equals(object obj) {
    if (ReferenceEquals(this, obj))
      return true;
    if (obj == null)
      return false;
    // Exact runtime types must match, so an instance of a derived wrapper never equals a plain
    // PDFObject.
    if (obj.GetType() != GetType())
      return false;
    // Both runtime types are equal here, so the cast holds and the comparison is left to native
    // code.
    return SameTypeEquals((PDFObject)obj);
  }

  /**
   * Returns a std::string representation of the object. All possible
   * exceptions are caught internally and turned into a string apparent
   * distress.
   *
   * @return A <tt>std::wstring</tt> representation of the PDF object, or
   * a string in apparent distress.
   */
  public override string ToString() { string ret = PDFLPINVOKE.PDFObject_ToString(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /**
   * Tests for object type equality. The static type of a parameter to
   * this function is advice about the kind of object it is comparing.
   * But if the actual run-time types are different, it returns false.
   *
   * Pass in our NIL object and get false, otherwise pass a PDFObject and call
   * that objects svC_SameEquals.
   * @param obj Object to compare to.
   * @return True if the input parameter is of the same type as this object.
   */
  internal bool SameTypeEquals(PDFObject obj) { bool ret = PDFLPINVOKE.PDFObject_SameTypeEquals(swigCPtr, PDFObject.getCPtr(obj)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /**
   * Returns a new PDFObject that is a deep copy of the receiver. If the
   * receiver is an indirect object, this calls Clone(true), otherwise it
   * calls Clone(false). In both cases the new object is immutable and has
   * no parent.
   * @return A copy of the object.
   */
  public PDFObject Clone() { PDFLPINVOKE.PDFObject_Clone__SWIG_0(swigCPtr);PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /**
   * Clone with a flag for indirect. Version Clone(doc, indirect) can throw
   * APDFLibErrors.Code.DOC_CLOSED to catch the case when the containing document
   * of parameter doc is in process of closing.
   *
   * If doc is not on ObjectManager list, then it is put onto it inside of Clone().
   * If doc on ObjectManager list and closing[doc->GetDocPointer()] is true, then
   * exception is thrown. PDF objects that use document need to check the reference
   * of their parameter doc using ObjectManager::registerObject() in order to
   * prevent crash.
   *
   * @see Document::RegisterDoc()
   * @see Document::IsRegisterDoc()
   * @see Document::IsClosing()
   * @see Document::SetClosing()
   *
   * @param doc The document to associate this PDF object with.
   * @param indirect Flag to set or clear the indirect bit in the clone.
   *    Note that in a direct object a flag of <tt>false</tt> and the default
   *    do the same thing.
   * @return A copy of the object. It is immutable and has no parent.
   */
  public PDFObject Clone(Document doc) { PDFLPINVOKE.PDFObject_Clone__SWIG_1(swigCPtr, Document.getCPtr(doc));PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }
  /// <summary>
  /// Native Clone returns nothing here. The clone's wrapper is taken from the object factory, so
  /// the native call must come first. A pending native error is raised only after Retrieve.
  /// </summary>
  public PDFObject Clone(Document doc, bool indirect) { PDFLPINVOKE.PDFObject_Clone__SWIG_2(swigCPtr, Document.getCPtr(doc), indirect);PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /// <summary>
  /// A null obj reaches native code as a null pointer.
  /// </summary>
  public PDFObject Clone(PDFObject obj) { PDFLPINVOKE.PDFObject_Clone__SWIG_3(swigCPtr, PDFObject.getCPtr(obj));PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }
  public PDFObject Clone(PDFObject obj, bool indirect) { PDFLPINVOKE.PDFObject_Clone__SWIG_4(swigCPtr, PDFObject.getCPtr(obj), indirect);PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /// <summary>
  /// Destroy leaves the managed handle and the ownership flag unchanged.
  /// </summary>
  public void Destroy() { PDFLPINVOKE.PDFObject_Destroy(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); }

  /**
   * Outright compares the PDFHashValue of the two objects.
   *
   * @return APDFObjectComparison::APDFObjectLhsSmaller, APDFObjectComparison::APDFObjectEqual, or
   * APDFObjectComparison::APDFObjectLhsLarger depending on if PDFHashValue of lhs object is smaller
   * than, equal to, or larger than PDFHashValue of rhs object respectively.
   *
   */
  public PDFObjectComparison CompareTo(PDFObject rhs) { PDFObjectComparison ret = (PDFObjectComparison)PDFLPINVOKE.PDFObject_CompareTo(swigCPtr, PDFObject.getCPtr(rhs)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /// <summary>
  /// The result is whatever the native walk reports. A null enumProc is passed as a null pointer.
  /// </summary>
  public bool EnumPDFObjects(PDFObjectEnumProc enumProc) { bool ret = PDFLPINVOKE.PDFObject_EnumPDFObjects(swigCPtr, PDFObjectEnumProc.getCPtr(enumProc)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  /// <summary>
  /// Runs only from Dispose(true), before the native delete.
  /// </summary>
  private void DisposeChildren() {
    PDFLPINVOKE.PDFObject_DisposeChildren(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /**
   * Returns whether the object is indirect. Indirect objects have unique
   * object and generation numbers.
   * @return <tt>true</tt> if the object is indirect, <tt>false</tt> otherwise.
   */
  public bool Indirect { get { bool ret = PDFLPINVOKE.PDFObject_Indirect_get(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }
  /**
   * Gets the object's generation number. Nonindirect PDFObjects always return 0.
   * @return Object's generation number.
   */
  public int Generation { get { int ret = PDFLPINVOKE.PDFObject_Generation_get(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }
  /**
   * If indirect, gets the object's ID number, otherwise returns 0.
   * @return Object's ID number.
   */
  public int ID { get { int ret = PDFLPINVOKE.PDFObject_ID_get(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }
  /**
   * A value that uniquely identifies an indirect object in its document.
   * Its main use is to determine whether or not indirect objects with
   * the same ID and generation pair are equal or not. In the case
   * of Document objects, PDFHashValue is the same value that GetDocPointer()
   * returns.
   * @return The object's PDFHashValue.
   */
  public int PDFHashValue { get { int ret = PDFLPINVOKE.PDFObject_PDFHashValue_get(swigCPtr); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }
  /// <summary>
  /// The wrapper comes from the object factory and is cast, so a result that is not a Document
  /// throws InvalidCastException.
  /// </summary>
  public Document Document { get { PDFLPINVOKE.PDFObject_Document_get(swigCPtr);Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; } }

  /// <summary>
  /// The object factory decides the wrapper's runtime type; callers receive it as PDFObject.
  /// </summary>
  internal static PDFObject fromCPtr(IntPtr fromCPtrParm) { PDFLPINVOKE.PDFObject_fromCPtr(fromCPtrParm);PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }
}
}
