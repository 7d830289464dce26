/*
 * Wraps a native named function as a Function and adds a public constructor that takes one string.
 * The object is created natively, fetched from the object factory and taken over by the transfer
 * constructor, and any pending native error is thrown afterwards.
 */
namespace Dalrifen.PDFL {

public class NamedFunction : Function {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal NamedFunction(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.NamedFunction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(NamedFunction obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          // The flag lives in Function. Clearing it before base.Dispose means the base sees this
          // object as no longer owned.
          PDFLPINVOKE.delete_NamedFunction(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static NamedFunction ConstructorRetrieve(global::System.IntPtr ignored) {
    return (NamedFunction)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor runs first with the same rhs. This layer then copies rhs's own handle, or
  /// a zero handle if rhs is null.
  /// </summary>
  internal NamedFunction(NamedFunction rhs, Function.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public NamedFunction(string arg0) : this(ConstructorRetrieve(PDFLPINVOKE.new_NamedFunction(arg0)), Function.InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
