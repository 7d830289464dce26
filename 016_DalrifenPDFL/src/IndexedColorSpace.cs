/*
 * Wraps a native indexed color space. The public constructor passes a base color space, a highest
 * index and a lookup list of ints to the native side, then adopts the managed wrapper the native
 * layer registered with the object factory. The property getters read native values, and each one
 * rethrows any exception the native side left pending after its call. Dispose frees this level's
 * native object first and then lets ColorSpace release its own handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
namespace Dalrifen.PDFL {
public class IndexedColorSpace : ColorSpace {
  private HandleRef swigCPtr;

  /// <summary>
  /// The base class receives the pointer converted by IndexedColorSpace_SWIGUpcast, while this
  /// class keeps the original pointer for its own native calls.
  /// </summary>
  internal IndexedColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.IndexedColorSpace_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(IndexedColorSpace obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // The ownership flag is cleared before the delete, so a repeated Dispose from the
          // finalizer or another thread cannot free the object twice.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_IndexedColorSpace(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The argument only forces the native constructor call to run first; the result is whatever
  /// wrapper the factory holds at that point.
  /// </summary>
  internal static IndexedColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (IndexedColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  internal IndexedColorSpace(IndexedColorSpace rhs, ColorSpace.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }
  /// <summary>
  /// The lookup list is copied into a temporary Int32Vector so it can cross to the native
  /// constructor.
  /// </summary>
  public IndexedColorSpace(ColorSpace base_, int hival, IList<int> lookup) : this(ConstructorRetrieve(PDFLPINVOKE.new_IndexedColorSpace(ColorSpace.getCPtr(base_), hival, Int32Vector.getCPtr(new Int32Vector(lookup)))), new ColorSpace.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.IndexedColorSpace_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public ColorSpace Base {
    get {
      IntPtr cPtr = PDFLPINVOKE.IndexedColorSpace_Base_get(swigCPtr);
      // The returned ColorSpace is taken from the object factory once the native getter has run.
      ColorSpace ret = (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public int HiVal {
    get {
      int ret = PDFLPINVOKE.IndexedColorSpace_HiVal_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public IList<int> Lookup {
    get {
      IntPtr cPtr = PDFLPINVOKE.IndexedColorSpace_Lookup_get(swigCPtr);
      // A zero pointer gives null, but only after any pending native exception has been thrown.
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (Int32Vector vec = new Int32Vector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        // Copying into a List lets the result outlive the native vector, which the using block
        // frees on exit.
        return new List<int>(vec);
      }
    }
  }

}
}
