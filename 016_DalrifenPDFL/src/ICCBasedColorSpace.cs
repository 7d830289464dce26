/*
 * Wraps a native ICC-based colour space built from a PDF stream, optionally with an explicit
 * component count. Construction, disposal and handle sharing follow one pattern: the native
 * constructor runs, the factory supplies a wrapper, and the new instance copies that wrapper's
 * handle. Properties move data across the native boundary in two ways. Objects such as Alternate
 * and Stream come back through the object factory. The Range list is copied into a managed List so
 * no native vector outlives the getter.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class ICCBasedColorSpace : ColorSpace {
  /// <summary>
  /// Holds the pointer typed as ICCBasedColorSpace; the base class gets the pointer converted by
  /// ICCBasedColorSpace_SWIGUpcast.
  /// </summary>
  private HandleRef swigCPtr;

  internal ICCBasedColorSpace(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.ICCBasedColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(ICCBasedColorSpace obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(Boolean disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {
          if(disposing)
            DisposeChildren();
          // Ownership is cleared before deletion, and the handle is zeroed afterwards, so a second
          // Dispose is a no-op for the native object.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ICCBasedColorSpace(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The IntPtr is ignored; it only forces the native constructor call to run before the factory
  /// hands back the matching wrapper.
  /// </summary>
  internal static ICCBasedColorSpace ConstructorRetrieve(IntPtr ignored) {
    ICCBasedColorSpace ret = (ICCBasedColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return ret;
  }

  
  internal ICCBasedColorSpace(ICCBasedColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      // Shares rhs's native handle; no new native colour space is created.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// nComps is passed unchecked to the native constructor, and any rejection surfaces as the
  /// pending exception below.
  /// </summary>
  public ICCBasedColorSpace(PDFStream iccStream, int nComps) : this(ConstructorRetrieve(PDFLPINVOKE.new_ICCBasedColorSpace__SWIG_0(PDFStream.getCPtr(iccStream), nComps)), default(ColorSpace.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public ICCBasedColorSpace(PDFStream iccStream) : this(ConstructorRetrieve(PDFLPINVOKE.new_ICCBasedColorSpace__SWIG_1(PDFStream.getCPtr(iccStream))), default(ColorSpace.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.ICCBasedColorSpace_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public ColorSpace Alternate {
    set {
      // A null Alternate is sent as a zero handle by ColorSpace.getCPtr.
      PDFLPINVOKE.ICCBasedColorSpace_Alternate_set(swigCPtr, ColorSpace.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.ICCBasedColorSpace_Alternate_get(swigCPtr);
      ColorSpace ret = (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public System.Collections.Generic.IList<double> Range {
    set {
      // Null clears the native range by passing a zero handle. Otherwise the list is copied into a
      // fresh DoubleVector, for example [0, 1, 0, 1, 0, 1] for three components.
      PDFLPINVOKE.ICCBasedColorSpace_Range_set(swigCPtr, DoubleVector.getCPtr((value == null) ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      IntPtr cPtr = PDFLPINVOKE.ICCBasedColorSpace_Range_get(swigCPtr);
      // A zero pointer means no range. The pending-error check still runs before null is returned,
      // so a native failure is not mistaken for an empty range.
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      // The wrapper takes ownership of the returned vector, and using frees it once its values are
      // copied into the managed List.
      using (DoubleVector vector = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new System.Collections.Generic.List<double>(vector);
      }
    } 
  }

  public PDFStream Stream {
    get {
      // The result is fetched from the object factory rather than returned by the native call.
      PDFLPINVOKE.ICCBasedColorSpace_Stream_get(swigCPtr);
      PDFStream ret = (PDFStream)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
