/*
 * Wraps a native output nozzle as a subclass of BaseOutputNozzle and holds two views of one native
 * object: its own pointer here and the upcast pointer given to the base. Dispose deletes through
 * the derived pointer when owned, clearing the inherited ownership flag, and only then calls the
 * base Dispose.
 */
namespace Dalrifen.PDFL {

public class OutputNozzle : BaseOutputNozzle {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer converted by OutputNozzle_SWIGUpcast, while this class keeps the
  /// unconverted one.
  /// </summary>
  internal OutputNozzle(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.OutputNozzle_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(OutputNozzle obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_OutputNozzle(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static OutputNozzle ConstructorRetrieve(global::System.IntPtr ignored) {
    return (OutputNozzle)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal OutputNozzle(OutputNozzle rhs, BaseOutputNozzle.InternalConstruct signifier) : base(rhs, signifier) {
    // A null rhs leaves this handle zero.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
