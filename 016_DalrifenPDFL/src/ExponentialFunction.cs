/*
 * Wraps a native exponential function as a subclass of Function and keeps its own typed handle
 * beside the base class's upcast one. Construction copies the domain and the C0 and C1 lists into
 * temporary native double vectors, calls the native constructor, and adopts the object that the
 * factory hands back. Disposal first deletes through the derived native destructor and then hands
 * over to Function's Dispose. N, C0 and C1 read and write native state, and list values are copied
 * in both directions.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class ExponentialFunction : Function {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base class receives the upcast pointer and the ownership flag, because swigCMemOwn is
  /// declared in Function. This class keeps the original pointer for its own native calls.
  /// </summary>
  internal ExponentialFunction(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.ExponentialFunction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ExponentialFunction obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if(disposing) {
            DisposeChildren();
          }
          // swigCMemOwn is shared with Function. It is cleared here, after the derived destructor
          // is chosen, so base.Dispose always runs with the flag already false.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ExponentialFunction(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static ExponentialFunction ConstructorRetrieve(global::System.IntPtr ignored) {
    global::System.Object o = PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return (ExponentialFunction)o;
  }

  /// <summary>
  /// The ownership flag is left to the base constructor; this constructor only copies rhs's typed
  /// handle. A null rhs leaves a zero handle.
  /// </summary>
  internal ExponentialFunction(ExponentialFunction rhs, Function.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null)
    { swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero); return; }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// Each list becomes a new DoubleVector for the native call. ConstructorRetrieve ignores the
  /// pointer that call returns and takes the object from the factory instead. The pending-exception
  /// check runs only after both chained constructors have finished.
  /// </summary>
  public ExponentialFunction(global::System.Collections.Generic.IList<double> domain, int nOutputs, global::System.Collections.Generic.IList<double> C0, global::System.Collections.Generic.IList<double> C1, double N) : this(ConstructorRetrieve(PDFLPINVOKE.new_ExponentialFunction(DoubleVector.getCPtr(new DoubleVector(domain)), nOutputs, DoubleVector.getCPtr(new DoubleVector(C0)), DoubleVector.getCPtr(new DoubleVector(C1)), N)), default(Function.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public override string ToString() {
    string ret = PDFLPINVOKE.ExponentialFunction_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.ExponentialFunction_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public double N {
    set {
      PDFLPINVOKE.ExponentialFunction_N_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.ExponentialFunction_N_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public global::System.Collections.Generic.IList<double> C0 {
    set {
      // A null list passes a zero pointer. Otherwise the values are copied into a new native
      // vector before the call.
      PDFLPINVOKE.ExponentialFunction_C0_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.ExponentialFunction_C0_get(swigCPtr);
      // A zero pointer means one of two things: a pending native exception, which is thrown, or no
      // value, in which case null is returned.
      if (cPtr == global::System.IntPtr.Zero)
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        else return null;
      // This wrapper owns the native vector, so leaving the using block frees it after its doubles
      // have been copied into the returned List. Changing that list does not alter the function
      // until it is assigned back through the setter.
      using (DoubleVector csValueList = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        global::System.Collections.Generic.List<double> sValueList = new global::System.Collections.Generic.List<double>(csValueList);
        return sValueList;
      }
    }
  }

  public global::System.Collections.Generic.IList<double> C1 {
    set {
      PDFLPINVOKE.ExponentialFunction_C1_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.ExponentialFunction_C1_get(swigCPtr);
      if (cPtr == global::System.IntPtr.Zero)
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        else return null;
      using (DoubleVector csValueList = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        global::System.Collections.Generic.List<double> sValueList = new global::System.Collections.Generic.List<double>(csValueList);
        return sValueList;
      }
    }
  }
}

}
