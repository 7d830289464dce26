using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Collections.Generic;

namespace Dalrifen.PDFL {

/// <summary>
/// DocTextFinderMatch that represents a particular match
/// <para>
/// returned by a call to <see cref="Dalrifen.PDFL.DocTextFinder.FindNext()">Dalrifen.PDFL.DocTextFinder.FindNext()</see>. A match has a matching string (MatchString) and a collection
/// of quad descriptions (QuadInfo), one for each page on which the match appears. Although a Quad has a bounding box, it
/// is possible that the text does not actually fill the entire bounding box.
/// </para>
/// </summary>
public partial class DocTextFinderMatch : IDisposable {
  private HandleRef swigCPtr;

  /// <summary>
  /// When true, this wrapper deletes the native match on dispose; when false, something else frees
  /// it.
  /// </summary>
  protected bool swigCMemOwn;

  internal DocTextFinderMatch(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(DocTextFinderMatch obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~DocTextFinderMatch() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock (this) {
      // Ownership is cleared before the native delete, and the handle is zeroed even for
      // non-owners, so a repeated Dispose or the finalizer does nothing. Children are released
      // only on an explicit Dispose, never from the finalizer.
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_DocTextFinderMatch(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static DocTextFinderMatch ConstructorRetrieve(IntPtr ignored) {
    return (DocTextFinderMatch)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  // This internal constructor should only be invoked by ConstructorRetrieve.
  internal DocTextFinderMatch(DocTextFinderMatch rhs,
      InternalConstruct signifier) {
    if(rhs != null) {
      // Takes over the handle and ownership of rhs and strips rhs of ownership, so only one
      // wrapper deletes the native object.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    }
  }

  private void DisposeChildren() {
    PDFLPINVOKE.DocTextFinderMatch_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// String found by the text search
  /// </summary>
  public string MatchString { get {
    string ret = PDFLPINVOKE.DocTextFinderMatch_MatchString_get(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  } }

  /// <summary>
  /// Collection of quads (one per page(see <see cref="Dalrifen.PDFL.DocTextFinderQuadInfo">Dalrifen.PDFL.DocTextFinderQuadInfo</see>)) showing where each instance
  /// of the matching string was found
  /// </summary>
  public IList<DocTextFinderQuadInfo> QuadInfo { get {
    // Each read copies into a new managed list and disposes the native vector, so edits to the
    // list do not reach the match. Returns null when the native pointer is zero.
    IntPtr cPtr = PDFLPINVOKE.DocTextFinderMatch_QuadInfo_get(swigCPtr);
    if(cPtr != IntPtr.Zero) { using (DocTextFinderQuadInfoVector tmpP = new DocTextFinderQuadInfoVector(cPtr, true)) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return new List<DocTextFinderQuadInfo>(tmpP); } }    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return null;
  } }
}

} // namespace Dalrifen.PDFL
