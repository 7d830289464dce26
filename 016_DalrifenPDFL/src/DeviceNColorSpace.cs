/*
 * Wraps a native DeviceN color space as a ColorSpace subclass, holding its own pointer next to the
 * upcast pointer kept by the base.
 */
namespace Dalrifen.PDFL {

public class DeviceNColorSpace : ColorSpace {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// ColorSpace receives DeviceNColorSpace_SWIGUpcast(cPtr) along with the ownership flag; swigCPtr
  /// here keeps cPtr unchanged.
  /// </summary>
  internal DeviceNColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.DeviceNColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(DeviceNColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// When the inherited swigCMemOwn is true, it is set false and delete_DeviceNColorSpace frees the
  /// object; base.Dispose then runs with ownership already cleared.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DeviceNColorSpace(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static DeviceNColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (DeviceNColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal DeviceNColorSpace(DeviceNColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    // A null rhs gives a zero handle instead of dereferencing rhs.
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

}

}
