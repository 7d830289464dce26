/*
 * Wraps a native launch action that extends Action, built from a FileSpecification and carrying a
 * new-window flag. The wrapper keeps its own handle to the derived native object, while the base
 * class receives the pointer converted by LaunchAction_SWIGUpcast. The public constructor takes
 * its managed instance from the object factory and copies that instance's handle over. Properties
 * forward to native getters and setters and rethrow any pending native exception.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public class LaunchAction : Action {
  private HandleRef swigCPtr;

  internal LaunchAction(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.LaunchAction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(LaunchAction obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes the derived native object only when owned, clearing the ownership flag inherited from
  /// Action first; base.Dispose then always runs inside the same lock with that flag already
  /// cleared.
  /// </summary>
  public override void Dispose(bool disposing)
  {
     lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
          DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LaunchAction(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static LaunchAction ConstructorRetrieve(IntPtr ignored) {
    return (LaunchAction)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  /// <summary>
  /// Copies only rhs's handle here; ownership is handled by the Action constructor it chains to. A
  /// null rhs leaves this wrapper's handle zero.
  /// </summary>
  internal LaunchAction(LaunchAction rhs, InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      return;
    }
    swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
  }

  /// <summary>
  /// The factory's instance, not the pointer returned by the native constructor, is what this
  /// wrapper copies from.
  /// </summary>
  public LaunchAction(FileSpecification fileSpec) : this(ConstructorRetrieve(PDFLPINVOKE.new_LaunchAction(Dalrifen.PDFL.FileSpecification.getCPtr(fileSpec))), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.LaunchAction_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public FileSpecification FileSpecification
  {
    set {
      PDFLPINVOKE.LaunchAction_FileSpecification_set(swigCPtr, Dalrifen.PDFL.FileSpecification.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The native getter's return value is not used; the result is the object the factory holds
      // after the call, cast to FileSpecification.
      PDFLPINVOKE.LaunchAction_FileSpecification_get(swigCPtr);
      FileSpecification ret = (FileSpecification)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool NewWindow
  {
    set {
      PDFLPINVOKE.LaunchAction_NewWindow_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.LaunchAction_NewWindow_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
