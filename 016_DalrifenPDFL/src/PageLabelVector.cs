/*
 * Builds a native vector of PageLabel handles. The parameterless constructor creates an owned
 * native vector directly, without SWIGObjectFactory. Add appends one label at a time. The
 * enumerable constructor chains to the parameterless one and then adds each element in order.
 */
namespace Dalrifen.PDFL {

internal class PageLabelVector : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal PageLabelVector(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PageLabelVector obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PageLabelVector() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PageLabelVector(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  public PageLabelVector(global::System.Collections.IEnumerable c) : this() {
    if (c == null)
      throw new global::System.ArgumentNullException("c");
    // Foreach casts each element to PageLabel. An element of another type throws
    // InvalidCastException after the earlier elements were already added. A null element passes
    // the cast and is sent as a zero handle.
    foreach (PageLabel element in c) {
      this.Add(element);
    }
  }

  /// <summary>
  /// Unlike the retrieve-based constructors, the new pointer is wrapped directly with ownership
  /// set, so this vector deletes it on Dispose.
  /// </summary>
  public PageLabelVector() : this(PDFLPINVOKE.new_PageLabelVector__SWIG_0(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Add(PageLabel x) {
    // Only the label's handle crosses over, and no managed reference to the label is kept here.
    PDFLPINVOKE.PageLabelVector_Add(swigCPtr, PageLabel.getCPtr(x));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
