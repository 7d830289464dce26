/*
 * Wraps a native free-text annotation on a page, layered over the Annotation wrapper. It keeps its
 * own pointer to the derived native object, and the base receives the pointer returned by
 * FreeTextAnnotation_SWIGUpcast. The native constructor result is fetched through
 * SWIGObjectFactory and moved into the new wrapper. Results returned as objects, such as the
 * generated appearance Form and the colors, also come from the factory. The dash pattern is copied
 * between a managed list and a native DoubleVector. Every call rethrows any pending native
 * exception after it returns.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

public class FreeTextAnnotation : Annotation {
  /// <summary>
  /// This is the derived pointer. Ownership is tracked by the swigCMemOwn field inherited from
  /// Annotation, which this class and its base share.
  /// </summary>
  private HandleRef swigCPtr;

  /// <summary>
  /// The upcast runs before the base constructor, so the base holds the base-typed pointer and this
  /// field holds the original.
  /// </summary>
  internal FreeTextAnnotation(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.FreeTextAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(FreeTextAnnotation obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      // When this handle is already zero, only the base part is disposed.
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // The shared ownership flag is false before base.Dispose runs, so the base receives it
          // already cleared after the derived delete has run.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FreeTextAnnotation(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      // The base part is always disposed, inside the same lock, even when this handle was zero.
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// The new modifier hides Annotation's ConstructorRetrieve so this cast targets the derived type.
  /// </summary>
  internal static new FreeTextAnnotation ConstructorRetrieve(nint ignored) {
    return (FreeTextAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  /// <summary>
  /// The base constructor gets rhs for its own handle and ownership, and this constructor copies
  /// only the derived pointer.
  /// </summary>
  internal FreeTextAnnotation(FreeTextAnnotation rhs, InternalConstruct _) : base(rhs,default) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// Page and Rect are passed through getCPtr, so a null argument reaches the native constructor as
  /// a zero pointer.
  /// </summary>
  public FreeTextAnnotation(Page page, Rect initialRect, string defaultAppearance) : this(ConstructorRetrieve(PDFLPINVOKE.new_FreeTextAnnotation__SWIG_0(Page.getCPtr(page), Rect.getCPtr(initialRect), defaultAppearance)), default) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// This matches the constructor above but also forwards addAfter to the native constructor.
  /// </summary>
  public FreeTextAnnotation(Page page, Rect initialRect, string defaultAppearance, int addAfter) : this(ConstructorRetrieve(PDFLPINVOKE.new_FreeTextAnnotation__SWIG_1(Page.getCPtr(page), Rect.getCPtr(initialRect), defaultAppearance, addAfter)), default) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public override Form GenerateAppearance() {
    // The native call returns nothing directly, and the Form is then taken from the factory.
    PDFLPINVOKE.FreeTextAnnotation_GenerateAppearance(swigCPtr);
    Form ret = (Form)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    // The factory result is fetched before the pending-exception check, so a native failure still
    // throws here rather than returning.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.FreeTextAnnotation_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}

  public string DefaultAppearance {
    set {
      PDFLPINVOKE.FreeTextAnnotation_DefaultAppearance_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.FreeTextAnnotation_DefaultAppearance_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public HorizontalAlignment Quadding {
    set {
      // The enum crosses as an int. The getter casts back without checking, so an undefined native
      // value becomes an unnamed HorizontalAlignment.
      PDFLPINVOKE.FreeTextAnnotation_Quadding_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      HorizontalAlignment ret = (HorizontalAlignment)PDFLPINVOKE.FreeTextAnnotation_Quadding_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double FontSize {
    set {
      PDFLPINVOKE.FreeTextAnnotation_FontSize_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.FreeTextAnnotation_FontSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string FontFace {
    set {
      PDFLPINVOKE.FreeTextAnnotation_FontFace_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.FreeTextAnnotation_FontFace_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Color Color {
    set {
      // A null Color is sent as a zero pointer.
      PDFLPINVOKE.FreeTextAnnotation_Color_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.FreeTextAnnotation_Color_get(swigCPtr);
      Color ret = (Color)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Color TextColor {
    set {
      PDFLPINVOKE.FreeTextAnnotation_TextColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.FreeTextAnnotation_TextColor_get(swigCPtr);
      Color ret = (Color)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double BorderStyleWidth {
    set {
      PDFLPINVOKE.FreeTextAnnotation_BorderStyleWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.FreeTextAnnotation_BorderStyleWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string BorderStyle {
    set {
      PDFLPINVOKE.FreeTextAnnotation_BorderStyle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.FreeTextAnnotation_BorderStyle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public IList<double> BorderStyleDashPattern {
    set {
      // A null list sends a zero pointer. Otherwise the values are copied into a new DoubleVector
      // before the call.
      PDFLPINVOKE.FreeTextAnnotation_BorderStyleDashPattern_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      IntPtr cPtr = PDFLPINVOKE.FreeTextAnnotation_BorderStyleDashPattern_get(swigCPtr);
      // A zero pointer from native code becomes a null list, but only after the exception check.
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      // The vector is wrapped as owned and copied into a List, and the using block frees the
      // native vector. For example, a native pattern of 3 and 2 returns a new List holding 3 and
      // 2.
      using (DoubleVector ret = new DoubleVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<double>(ret);
      }
    } 
  }

}

}
