/*
 * Holds a native annotation through a HandleRef and an owner flag. Deletion happens once, from
 * Dispose or the finalizer, and only when this wrapper owns the object.
 */
namespace Dalrifen.PDFL {

public class Annotation : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Annotation(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Annotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Annotation() {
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
          PDFLPINVOKE.delete_Annotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static Annotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Annotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Takes over ownership. The new wrapper inherits rhs's owner flag and rhs is left as a
  /// non-owning view of the same object. A null rhs gives an empty, non-owning wrapper.
  /// </summary>
  internal Annotation(Annotation rhs, InternalConstruct signifier) {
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

  /// <summary>
  /// Virtual, so subclasses can replace it. The native call places the Form in the object factory,
  /// and the pending-exception check runs only after Retrieve, so a failed call throws instead of
  /// returning.
  /// </summary>
  public virtual Form GenerateAppearance() {
    PDFLPINVOKE.Annotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}

}
