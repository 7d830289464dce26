namespace Dalrifen.PDFL {

/// This class represents a node (element) in the structure tree. The node may be an internal node or a leaf node. Examples of structure elements include paragraphs, headings, figures, and table cells.
public partial class StructElement : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// Whether this object has ownership of this native memory and should clean it up.
  protected bool swigCMemOwn;

  internal StructElement(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    // HandleRef ties the wrapper to the pointer so the GC cannot finalize this object while a
    // native call is using the handle.
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(StructElement obj) {
    // A null wrapper yields a zero handle rather than throwing, so the native side receives a null
    // pointer.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// {@inheritDoc}
  ~StructElement() {    Dispose(false);  }
  

  /// {@inheritDoc}
  public void Dispose() {
    Dispose(true);
    // Native memory is already released, so the finalizer must not run again.
    global::System.GC.SuppressFinalize(this);
  }

  /// {@inheritDoc}
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          // Children are released only on an explicit Dispose; the finalizer path leaves them
          // alone.
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          // Ownership is cleared before the native delete, so a repeated call, even one made from
          // inside the delete, cannot free the object twice.
          PDFLPINVOKE.delete_StructElement(swigCPtr);
        }
        // The handle is zeroed even when this wrapper never owned the memory, so later calls skip
        // all cleanup.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }







  /// <summary>
  /// The pointer argument is ignored; the object comes from the factory, which the preceding native
  /// call filled.
  /// </summary>
  internal static StructElement ConstructorRetrieve(global::System.IntPtr ignored) {
    return (StructElement)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Transfers ownership from rhs: after this only the new wrapper deletes the native object, so
  /// the two never both free it.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  internal StructElement(StructElement rhs, StructElement.InternalConstruct signifier) {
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


  /// Add a new child element to the element.
  public StructElement AddChild(string structType) {
    PDFLPINVOKE.StructElement_AddChild(swigCPtr, structType);
    // The native call leaves its result in the object factory; it is always taken out before the
    // exception check, so a failed call does not leave a stale object for the next Retrieve.
    StructElement ret = (StructElement)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }




  /// Adds a marked content reference to the object.
  public void AddMarkedContentRef(Page page, Container container) {
    PDFLPINVOKE.StructElement_AddMarkedContentRef(swigCPtr, Page.getCPtr(page), Container.getCPtr(container));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// Indicates whether this element's parent in the structure tree is the structure tree root.
  public bool ParentIsTreeRoot() {
    bool ret = PDFLPINVOKE.StructElement_ParentIsTreeRoot(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.StructElement_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// Provides access to the document that the structure element is associated with.
  public Document Document {
    get {
      PDFLPINVOKE.StructElement_Document_get(swigCPtr);
      Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// Provides access to the element's structural type.
  public string Type {
    get {
      string ret = PDFLPINVOKE.StructElement_Type_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// Provides access to the structure element's backing PDFDict object.
  public PDFDict PDFDict {
    get {
      PDFLPINVOKE.StructElement_PDFDict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// Provides access to the current number of children of the element.
  public int KidCount {
    get {
      int ret = PDFLPINVOKE.StructElement_KidCount_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }
}
}
