/*
 * Wraps a native drawable element. Translate, Rotate and Scale pass their numbers straight to
 * native calls, while Matrix, Clip and BoundingBox move wrapped objects across by handle and take
 * results from SWIGObjectFactory.Retrieve. Every native call except the delete in Dispose is
 * followed by a check that throws any pending native exception. Only the wrapper whose swigCMemOwn
 * is set deletes the native element.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

/// <summary>
/// Elements are objects that can be drawn. 
/// <para>
/// The Element class defines the attributes that are common across elements.
/// </para>
/// </summary>
public partial class Element : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Element(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Element obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~Element() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// An owned element releases native children on an explicit Dispose only, then is deleted; a
  /// non-owning wrapper just drops the pointer, and a second call does nothing.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Element(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }


  internal static Element ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Element)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Takes over rhs's pointer and ownership and leaves rhs non-owning, so only this wrapper deletes
  /// the native element; a null rhs gives an empty wrapper.
  /// </summary>
  internal Element(Element rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  public void Translate(double tx, double ty) {
    PDFLPINVOKE.Element_Translate(swigCPtr, tx, ty);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Rotate(double theta) {
    PDFLPINVOKE.Element_Rotate(swigCPtr, theta);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Scale(double sx, double sy) {
    PDFLPINVOKE.Element_Scale(swigCPtr, sx, sy);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The clone comes from SWIGObjectFactory.Retrieve, not from the native call's return; the
  /// overload below also passes cloneFlags as an int.
  /// </summary>
  public Element Clone() {
    PDFLPINVOKE.Element_Clone__SWIG_0(swigCPtr);
    Element ret = (Element)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public Element Clone(ElementCloneFlags cloneFlags) {
    PDFLPINVOKE.Element_Clone__SWIG_1(swigCPtr, (int)cloneFlags);
    Element ret = (Element)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Element_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The setter passes the Matrix handle, or a zero pointer for null; the getter returns the
  /// wrapper retrieved after its native call.
  /// </summary>
  public Matrix Matrix {
    set {
      PDFLPINVOKE.Element_Matrix_set(swigCPtr, Dalrifen.PDFL.Matrix.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.Element_Matrix_get(swigCPtr);
      Matrix ret = (Matrix)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Clip Clip {
    set {
      PDFLPINVOKE.Element_Clip_set(swigCPtr, Dalrifen.PDFL.Clip.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
	  PDFLPINVOKE.Element_Clip_get(swigCPtr);
      Clip ret = (Clip)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Read-only with no setter; the Rect is retrieved after the native getter runs.
  /// </summary>
  public Rect BoundingBox {
    get {
	  PDFLPINVOKE.Element_BoundingBox_get(swigCPtr);
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
