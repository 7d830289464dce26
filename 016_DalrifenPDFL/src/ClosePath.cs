/*
 * Wraps a native close-path segment with a default constructor and a string form. It uses the same
 * factory-based construction and ownership-checked disposal as its Segment base.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class ClosePath : Segment {
  private HandleRef swigCPtr;

  /// <summary>
  /// The base gets the pointer upcast to Segment; this class keeps the original.
  /// </summary>
  internal ClosePath(nint cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.ClosePath_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(ClosePath obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes the ClosePath handle first if owned and clears the shared ownership flag, so
  /// base.Dispose, called last under the same lock, sees it as false.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ClosePath(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static ClosePath ConstructorRetrieve(global::System.IntPtr ignored) { return (ClosePath)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); }
  internal ClosePath(ClosePath rhs, Segment.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// The native constructor's return value is ignored; the object is taken from SWIGObjectFactory
  /// and its handle is adopted.
  /// </summary>
  public ClosePath() : this(ConstructorRetrieve(PDFLPINVOKE.new_ClosePath()), default(Segment.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public override string ToString() {
    string ret = PDFLPINVOKE.ClosePath_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.ClosePath_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
