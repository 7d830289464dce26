namespace Dalrifen.PDFL {

/// This class represents the root node of the structure tree.
public partial class StructTreeRoot : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// Whether this object has ownership of this native memory and should clean it up.
  protected bool swigCMemOwn;

  internal StructTreeRoot(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    // HandleRef keeps this wrapper reachable for the duration of each native call.
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(StructTreeRoot obj) {
    // Null maps to a zero handle instead of throwing.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// {@inheritDoc}
  ~StructTreeRoot() {    Dispose(false);  }
  

  /// {@inheritDoc}
  public void Dispose() {
    Dispose(true);
    // Cleanup is done, so finalization is suppressed.
    global::System.GC.SuppressFinalize(this);
  }

  /// {@inheritDoc}
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          // Child wrappers are cleaned up only when Dispose is called directly, never from the
          // finalizer.
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          // Ownership is cleared before delete so a second Dispose never frees the same pointer.
          PDFLPINVOKE.delete_StructTreeRoot(swigCPtr);
        }
        // Zeroed for non-owning wrappers too, which makes every later Dispose a no-op.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }







  /// <summary>
  /// Argument unused; the wrapper is taken from the factory filled by the last native call.
  /// </summary>
  internal static StructTreeRoot ConstructorRetrieve(global::System.IntPtr ignored) {
    return (StructTreeRoot)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Moves ownership: rhs stops owning, so exactly one wrapper deletes the native root.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  internal StructTreeRoot(StructTreeRoot rhs, StructTreeRoot.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }


  // Because memory is owned by other objects we don't need a Native CloneObject, we can use the copy constructor.


  /// Add a new child element to the structure tree root.
  public StructElement AddChild(string structType) {
    PDFLPINVOKE.StructTreeRoot_AddChild(swigCPtr, structType);
    StructElement ret = (StructElement)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


  /// Get the child element at a specified index.
  public StructElement GetKid(int index) {
    PDFLPINVOKE.StructTreeRoot_GetKid(swigCPtr, index);
    // The result is always drained from the factory before a pending native exception is thrown,
    // keeping factory order aligned with calls.
    StructElement ret = (StructElement)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


  /// Find the element associated with a given ID.
  public StructElement FindElementFromID(string id) {
    PDFLPINVOKE.StructTreeRoot_FindElementFromID(swigCPtr, id);
    StructElement ret = (StructElement)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }


  private void DisposeChildren() {
    PDFLPINVOKE.StructTreeRoot_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// Provides access to the document that the structure tree root is associated with.
  public Document Document {
    get {
      PDFLPINVOKE.StructTreeRoot_Document_get(swigCPtr);
      Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// Provides access to the structure tree root's backing PDFDict object.
  public PDFDict PDFDict {
    get {
      PDFLPINVOKE.StructTreeRoot_PDFDict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// Provides access to the current number of kids (children) the structure tree root has.
  public int KidCount {
    get {
      int ret = PDFLPINVOKE.StructTreeRoot_KidCount_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
}
}
