/*
 * Wraps a native clip that holds a list of elements, which can be added at a position, read by
 * index, counted and removed. Objects built on the native side come back through
 * SWIGObjectFactory. The internal copy constructor moves both the handle and the ownership flag
 * into the new wrapper. Dispose deletes the native clip only while this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class Clip : global::System.IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Clip(nint cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Clip obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~Clip() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Zeroing the handle makes repeated calls do nothing; DisposeChildren runs only on explicit
  /// disposal.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Clip(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The pointer argument is ignored; the native call runs first and Retrieve returns the object it
  /// produced.
  /// </summary>
  internal static Clip ConstructorRetrieve(global::System.IntPtr ignored) { return (Clip)PDFLPINVOKE.SWIGObjectFactory.Retrieve(); }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves ownership: the new wrapper takes the flag from rhs and rhs stops owning, so only one of
  /// them deletes the native clip. A null rhs gives a zero handle and no ownership.
  /// </summary>
  internal Clip(Clip rhs, Clip.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  public override string ToString() {
    string ret = PDFLPINVOKE.Clip_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public Clip() : this(ConstructorRetrieve(PDFLPINVOKE.new_Clip()), default(Clip.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The copy is made natively and read from SWIGObjectFactory.
  /// </summary>
  public Clip Clone() {
    PDFLPINVOKE.Clip_Clone(swigCPtr);
    Clip ret = (Clip)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// addAfterIndex is passed through unchanged; the one-argument overload below uses a separate
  /// native entry.
  /// </summary>
  public void AddElement(Element element, int addAfterIndex) {
    PDFLPINVOKE.Clip_AddElement__SWIG_0(swigCPtr, Element.getCPtr(element), addAfterIndex);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddElement(Element element) {
    PDFLPINVOKE.Clip_AddElement__SWIG_1(swigCPtr, Element.getCPtr(element));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Element GetElement(int index) {
    PDFLPINVOKE.Clip_GetElement(swigCPtr, index);
    Element ret = (Element)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public int NumElements() {
    int ret = PDFLPINVOKE.Clip_NumElements(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Two overloads, one taking an index alone and one taking an index and a count, each reaching
  /// its own native entry.
  /// </summary>
  public void RemoveElements(int index) {
    PDFLPINVOKE.Clip_RemoveElements__SWIG_0(swigCPtr, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveElements(int index, int count) {
    PDFLPINVOKE.Clip_RemoveElements__SWIG_1(swigCPtr, index, count);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Clip_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
