/*
 * Wraps a native file specification built from a Document and a path, and exposes the path, a
 * string form and an associated PDFObject. Construction goes through an object factory: the native
 * constructor call leaves an object that ConstructorRetrieve picks up, and the internal
 * constructor moves that object's handle and ownership into the new instance. Dispose releases
 * native children and then the native object, but only when this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class FileSpecification : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal FileSpecification(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FileSpecification obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~FileSpecification() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FileSpecification(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }
  /// <summary>
  /// The IntPtr argument is ignored; its only role is to make the native constructor call run
  /// before the factory is read.
  /// </summary>
  internal static FileSpecification ConstructorRetrieve(global::System.IntPtr ignored) {
    return (FileSpecification)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Takes over rhs's handle and ownership and clears rhs's flag, so only this instance will delete
  /// the native object; a null rhs leaves a zero handle that Dispose skips.
  /// </summary>
  internal FileSpecification(FileSpecification rhs, FileSpecification.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    }
    else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// The path string is marshalled to native code as given, with no managed validation.
  /// </summary>
  public FileSpecification(Document doc, string path) : this(ConstructorRetrieve(PDFLPINVOKE.new_FileSpecification(Document.getCPtr(doc), path)), default(FileSpecification.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public override string ToString() {
    string ret = PDFLPINVOKE.FileSpecification_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    // Child release here is a native call, made only from an explicit Dispose.
    PDFLPINVOKE.FileSpecification_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public string Path {
    get {
      string ret = PDFLPINVOKE.FileSpecification_Path_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public PDFObject PDFObject {
    get {
      // The getter's native return value is discarded; the PDFObject is taken from the object
      // factory that this call fills.
      PDFLPINVOKE.FileSpecification_PDFObject_get(swigCPtr);
      PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
