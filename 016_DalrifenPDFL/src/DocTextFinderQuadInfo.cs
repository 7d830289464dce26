using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

namespace Dalrifen.PDFL {

/// <summary>
/// DocTextFinderQuadInfo is a part of a <see cref="Dalrifen.PDFL.DocTextFinderMatch">Dalrifen.PDFL.DocTextFinderMatch</see> object (see <see cref="Dalrifen.PDFL.DocTextFinderMatch.QuadInfo">Dalrifen.PDFL.DocTextFinderMatch.QuadInfo</see>) that describes where the match
/// object appears on a specific page. For each page containing the match, there will be one DocTextFinderQuadInfo object.
/// </summary>
public partial class DocTextFinderQuadInfo : IDisposable {
  private HandleRef swigCPtr;

  protected bool swigCMemOwn;

  internal DocTextFinderQuadInfo(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(DocTextFinderQuadInfo obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinderQuadInfo() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock (this) {
      // Only an owning wrapper releases children and deletes the native object. Children are
      // released only on an explicit Dispose, never from the finalizer.
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DocTextFinderQuadInfo(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static DocTextFinderQuadInfo ConstructorRetrieve(IntPtr ignored) {
    return (DocTextFinderQuadInfo)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  // This internal constructor should only be invoked by ConstructorRetrieve.
  internal DocTextFinderQuadInfo(DocTextFinderQuadInfo rhs,
      InternalConstruct signifier) {
    if(rhs != null) {
      // Moves ownership from rhs so the native object is deleted once.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    }
  }

  private void DisposeChildren() {
    PDFLPINVOKE.DocTextFinderQuadInfo_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Page on which the string was found
  /// </summary>
  public int PageNum { get {
    int ret = PDFLPINVOKE.DocTextFinderQuadInfo_PageNum_get(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  } }

  /// <summary>
  /// Collection of quads (<see cref="Dalrifen.PDFL.Quad">Dalrifen.PDFL.Quad</see>) describing where the match is on this page
  /// </summary>
  public IList<Quad> Quads { get {
    // Each read returns a fresh managed copy, and the temporary native vector is disposed right
    // after copying. Null when the native side returns no vector.
    IntPtr cPtr = PDFLPINVOKE.DocTextFinderQuadInfo_Quads_get(swigCPtr);
    if(cPtr != IntPtr.Zero) { using (QuadVector tmpP = new QuadVector(cPtr, true)) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return new List<Quad>(tmpP); } }    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return null;
  } }

  /// <summary>
  /// Creates the native object, then adopts the handle and ownership of the wrapper the object
  /// factory hands back. The pointer passed to ConstructorRetrieve is ignored.
  /// </summary>
  public DocTextFinderQuadInfo() : this(ConstructorRetrieve(PDFLPINVOKE.new_DocTextFinderQuadInfo()), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

} // namespace Dalrifen.PDFL
