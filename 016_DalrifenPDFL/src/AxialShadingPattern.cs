/*
 * Wraps a native axial shading pattern on top of the ShadingPattern wrapper. The base keeps the
 * upcast pointer and the shared owner flag, while this class keeps the pointer of the derived
 * type.
 */
namespace Dalrifen.PDFL {

public class AxialShadingPattern : ShadingPattern {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal AxialShadingPattern(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.AxialShadingPattern_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(AxialShadingPattern obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes through the derived type after clearing the shared owner flag, so base.Dispose finds
  /// the flag false and only zeroes its own handle. Both locks are on this, and C# locks are
  /// re-entrant.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_AxialShadingPattern(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static AxialShadingPattern ConstructorRetrieve(global::System.IntPtr ignored) {
    return (AxialShadingPattern)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// The base constructor moves ownership away from rhs. This line only copies rhs's derived
  /// pointer.
  /// </summary>
  internal AxialShadingPattern(AxialShadingPattern rhs, Pattern.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
