/*
 * Wraps a native function object that maps a list of doubles to another list of doubles. Apply
 * copies the arguments into a DoubleVector, calls the native function and copies the owned result
 * back into a managed List. Domain and Range use the same copy in both directions. NInputs and
 * NOutputs are read-only native values. Ownership follows the same handle and flag rules as the
 * other wrappers. Equality goes through operator== and Equals.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public partial class Function : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Function(nint cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Function obj) {
    // The null test goes through operator==, whose reference checks return before Equals is
    // reached, so a null obj yields a zero handle.
    return (obj == (Function)null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~Function() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            // This runs only on explicit Dispose, never from the finalizer.
            DisposeChildren();
          }
          // Clearing the flag before the delete, with the handle zeroed afterwards, makes a
          // repeated Dispose do nothing.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Function(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  public static Function Default {
    get {
      // Each read builds a new NamedFunction, so two reads give two distinct objects.
      return new NamedFunction("Default");
    }
  }

  public static Function Identity {
    get {
      return new NamedFunction("Identity");
    }
  }

  public static bool operator==(Function a, Function b) {
    // The same reference, including both null, is equal. A single null is unequal, and any other
    // pair defers to Equals.
    if ((object)a == (object)b) return true;
    if ((object)a == null || (object)b == null) return false;
    return a.Equals(b);
  }

  public static bool operator!=(Function a, Function b) {
    return !(a == b);
  }

  internal static Function ConstructorRetrieve(nint ignored) {
    return (Function)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// This moves ownership from rhs, and rhs keeps only a non-owning copy of the handle.
  /// </summary>
  internal Function(Function rhs, InternalConstruct _) {
    if (rhs == (Function)null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      // Only one wrapper can own the native function at a time.
      rhs.swigCMemOwn = false;
    }
  }

  public override string ToString() {
    string ret = PDFLPINVOKE.Function_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public virtual IList<double> Apply(IList<double> args) {
    // The native result is wrapped as owned, so the using block frees it even when the
    // pending-exception check throws.
    using (DoubleVector ret = new DoubleVector(PDFLPINVOKE.Function_Apply(swigCPtr, DoubleVector.getCPtr(new DoubleVector(args))), true)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    // The returned list is a managed copy and does not refer to native memory.
    return new List<double>(ret);
    }
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Function_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public IList<double> Domain {
    set {
      // A null value sends a zero pointer rather than an empty vector.
      PDFLPINVOKE.Function_Domain_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      IntPtr cPtr = PDFLPINVOKE.Function_Domain_get(swigCPtr);
      // A zero native pointer becomes a null list after the exception check.
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (DoubleVector ret = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<double>(ret);
      }
    } 
  }

  public IList<double> Range {
    set {
      PDFLPINVOKE.Function_Range_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // Range reads follow the Domain pattern, so a zero pointer becomes null and anything else
      // becomes a copied List.
      IntPtr cPtr = PDFLPINVOKE.Function_Range_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (DoubleVector ret = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<double>(ret);
      }
    } 
  }

  public int NInputs {
    get {
      int ret = PDFLPINVOKE.Function_NInputs_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int NOutputs {
    get {
      int ret = PDFLPINVOKE.Function_NOutputs_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
