/*
 * Wraps a native content object as a disposable .NET handle that holds an ordered set of Element
 * objects. Each member forwards to a PDFLPINVOKE call on swigCPtr, then throws any exception that
 * PDFLPINVOKE reports as pending. The public constructor and GetElement take their result from
 * SWIGObjectFactory.Retrieve rather than from the native call's return value. Whether Dispose
 * frees native memory depends on swigCMemOwn, which the internal rhs constructor moves from one
 * wrapper to another.
 */
namespace Dalrifen.PDFL {

public class Content : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native object; Dispose clears it before deleting, so a
  /// second call cannot delete twice.
  /// </summary>
  protected bool swigCMemOwn;

  internal Content(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Content obj) {
    // A null wrapper becomes a zero handle, so native code receives a null pointer.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Content() {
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
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Content(swigCPtr);
        }
        // Zeroing the handle makes later Dispose calls, including the finalizer's, do nothing.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static Content ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Content)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Takes over rhs's native pointer and ownership and leaves rhs unowned, so the two wrappers
  /// never both delete it; a null rhs yields an empty, unowned wrapper.
  /// </summary>
  internal Content(Content rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  internal enum InternalConstruct {
    Signifier
  }

  public int NumElements {
    get {
      int ret = PDFLPINVOKE.Content_NumElements_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public Element GetElement(int i) {
    PDFLPINVOKE.Content_GetElement(swigCPtr, i);
    Element ret = (Element)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void RemoveElement(int arg0) {
    PDFLPINVOKE.Content_RemoveElement(swigCPtr, arg0);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddElement(Element element) {
    PDFLPINVOKE.Content_AddElement__SWIG_0(swigCPtr, Element.getCPtr(element));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddElement(Element element, int arg1) {
    PDFLPINVOKE.Content_AddElement__SWIG_1(swigCPtr, Element.getCPtr(element), arg1);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The return value of new_Content is ignored: ConstructorRetrieve casts the object from
  /// SWIGObjectFactory, and the rhs constructor moves its handle and ownership into this instance.
  /// </summary>
  public Content() : this(ConstructorRetrieve(PDFLPINVOKE.new_Content()), InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
