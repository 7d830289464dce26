/*
 * Wraps a native object that pairs a Language value with a prohibit flag, keeping its pointer in a
 * HandleRef plus a flag saying whether this wrapper must delete it. The public constructor has
 * native code build the object, takes the resulting managed instance from the object factory, and
 * moves its pointer and ownership into the new wrapper. Each property call forwards to a native
 * getter or setter and then rethrows any exception the native side left pending. Dispose deletes
 * the native object only when owned, then zeroes the handle so later calls do nothing.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public partial class LanguageSetting : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal LanguageSetting(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(LanguageSetting obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~LanguageSetting() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// DisposeChildren runs only on explicit disposal, not from the finalizer. Ownership is dropped
  /// before the native delete, and the handle is zeroed whether owned or not, so a repeated call
  /// skips both branches.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
          DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LanguageSetting(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static LanguageSetting ConstructorRetrieve(IntPtr ignored) {
    return (LanguageSetting)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves rhs's pointer and ownership into this wrapper and leaves rhs non-owning, so at most one
  /// of the two deletes the native object; a null rhs yields an empty, non-owning wrapper.
  /// </summary>
  internal LanguageSetting(LanguageSetting rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// ConstructorRetrieve ignores the pointer from the native constructor and returns the instance
  /// held by the factory; the moving constructor then transfers that instance's handle and
  /// ownership here.
  /// </summary>
  public LanguageSetting(Language language, bool prohibit) : this(ConstructorRetrieve(PDFLPINVOKE.new_LanguageSetting((int)language, prohibit)), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Language Language
  {
    set {
      PDFLPINVOKE.LanguageSetting_Language_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The native side returns an int, which is cast back to Language without checking that it
      // names a defined member.
      int ret = PDFLPINVOKE.LanguageSetting_Language_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (Language)ret;
    } 
  }

  public bool Prohibit
  {
    set {
      PDFLPINVOKE.LanguageSetting_Prohibit_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      bool ret = PDFLPINVOKE.LanguageSetting_Prohibit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  private void DisposeChildren() {
    PDFLPINVOKE.LanguageSetting_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
}

}
