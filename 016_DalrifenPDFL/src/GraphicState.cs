/*
 * Wraps a native graphics-state object whose line, dash, color and rendering settings are read and
 * written through properties. Each accessor forwards to a PDFLPINVOKE getter or setter, then
 * rethrows any exception the native side queued. Object-valued getters return the wrapper produced
 * by PDFLPINVOKE.SWIGObjectFactory.Retrieve. The public constructor builds its instance the same
 * way, then takes over the handle and ownership of the factory's object. Disposal deletes the
 * native object only when owned, and zeroes the handle so later calls do nothing.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

/**
 * GraphicState Class.
 *
 * At any given moment, several graphics parameters form a set called the graphics state.
 * Graphics state values are defined by operators, graphics state operators affect only
 * subsequent painting operations; they do not change the graphics state of any paths previously
 * constructed or previously imported content, and changes made to the graphics state within a
 * Graphics Object only apply to that Graphics Object.
 * @see Graphics in PDF Reference
 */
public partial class GraphicState : IDisposable {
  /// <summary>
  /// Native object address; replaced by a zero handle after disposal.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native object; moved rather than shared by the
  /// InternalConstruct constructor.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Adopts an existing native pointer; cMemoryOwn decides whether Dispose frees it.
  /// </summary>
  internal GraphicState(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper maps to a zero handle, so native setters receive a null pointer instead of this
  /// method throwing.
  /// </summary>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(GraphicState obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Finalizer path; passing false skips DisposeChildren, which would make another native call.
  /// </summary>
  ~GraphicState() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The lock keeps two disposals of one instance from both deleting. Ownership is cleared before
  /// the delete, so a repeat call never deletes again.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_GraphicState(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Ignores its argument. The native constructor call passed in runs first, and the instance comes
  /// from the object factory.
  /// </summary>
  internal static GraphicState ConstructorRetrieve(global::System.IntPtr ignored) {
    return (GraphicState)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
  }

  /// <summary>
  /// Marker type that selects the handle-adopting constructor instead of the public one.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Transfers ownership. This instance takes the handle and ownership flag of rhs, and rhs becomes
  /// non-owning, so only one wrapper deletes the native object.
  /// </summary>
  internal GraphicState(GraphicState rhs, global::Dalrifen.PDFL.GraphicState.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      // Without this, disposing both wrappers would delete the same native object twice.
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// new_GraphicState runs, ConstructorRetrieve fetches the factory's wrapper, and the
  /// InternalConstruct constructor moves its handle and ownership here.
  /// </summary>
  public GraphicState() : this(ConstructorRetrieve(PDFLPINVOKE.new_GraphicState()), new GraphicState.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Called only from Dispose(true), before the native delete.
  /// </summary>
  private void DisposeChildren() {
    PDFLPINVOKE.GraphicState_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public double Width { 
    set {
      PDFLPINVOKE.GraphicState_Width_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.GraphicState_Width_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public LineCap LineCap { 
    set {
      // Enum values cross the native boundary as plain ints, and the getter casts them back.
      PDFLPINVOKE.GraphicState_LineCap_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      LineCap ret = (LineCap)PDFLPINVOKE.GraphicState_LineCap_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public LineJoin LineJoin { 
    set {
      PDFLPINVOKE.GraphicState_LineJoin_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      LineJoin ret = (LineJoin)PDFLPINVOKE.GraphicState_LineJoin_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// The setter copies the list into a temporary DoubleVector, and a null list sends a zero
  /// pointer. The getter returns a managed copy, so changing that list leaves the native pattern
  /// unchanged until it is assigned back.
  /// </summary>
  public IList<double> DashPattern { 
    set {
      PDFLPINVOKE.GraphicState_DashPattern_set(swigCPtr, DoubleVector.getCPtr(value == null ? null : new DoubleVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.GraphicState_DashPattern_get(swigCPtr);
      IList<double> ret;
      if (cPtr == global::System.IntPtr.Zero) {
        ret = null;
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      } else {
        // The vector is owned here (true) and freed when the using block ends, after its items are
        // copied into the List.
        using (DoubleVector vector = new DoubleVector(cPtr, true)) {
          if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
          ret = new List<double>(vector);
        }
      }
      return ret;
    } 
  }

  public Color FillColor { 
    set {
      PDFLPINVOKE.GraphicState_FillColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      // The getter ignores this call's result and takes the Color from the object factory, as the
      // other object-valued getters do.
      PDFLPINVOKE.GraphicState_FillColor_get(swigCPtr);
      Color ret = (Color)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public Color StrokeColor { 
    set {
      PDFLPINVOKE.GraphicState_StrokeColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.GraphicState_StrokeColor_get(swigCPtr);
      Color ret = (Color)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double MiterLimit { 
    set {
      PDFLPINVOKE.GraphicState_MiterLimit_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.GraphicState_MiterLimit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double LineFlatness { 
    set {
      PDFLPINVOKE.GraphicState_LineFlatness_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      double ret = PDFLPINVOKE.GraphicState_LineFlatness_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public RenderIntent RenderIntent { 
    set {
      PDFLPINVOKE.GraphicState_RenderIntent_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      RenderIntent ret = (RenderIntent)PDFLPINVOKE.GraphicState_RenderIntent_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public ExtendedGraphicState ExtendedGraphicState { 
    set {
      PDFLPINVOKE.GraphicState_ExtendedGraphicState_set(swigCPtr, ExtendedGraphicState.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.GraphicState_ExtendedGraphicState_get(swigCPtr);
      ExtendedGraphicState ret = (ExtendedGraphicState)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
