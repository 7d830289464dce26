/*
 * Wraps a native optimizer object. The public constructor creates it natively. SetOption,
 * SetRecompressionType and SetCompressionQuality pass settings to it, and Optimize hands it a
 * Document and a string. Every native call goes through PDFLPINVOKE with swigCPtr. Each public
 * member then checks SWIGPendingException, so an error raised on the native side is rethrown as a
 * managed exception. The wrapper deletes the native object on Dispose or finalization, but only
 * while swigCMemOwn is true.
 */
namespace Dalrifen.PDFL {

public class PDFOptimizer : global::System.IDisposable {
  /// <summary>
  /// HandleRef pairs the native pointer with this wrapper, so the wrapper stays alive for the
  /// length of each P/Invoke call that receives it.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper must delete the native object. It is cleared once ownership is handed
  /// on or the object is deleted.
  /// </summary>
  protected bool swigCMemOwn;

  internal PDFOptimizer(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PDFOptimizer obj) {
    // A null wrapper maps to a zero handle, so a caller can pass null straight into a native call.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PDFOptimizer() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Runs under a lock on this, so an explicit Dispose and the finalizer cannot both delete. The
  /// flag is cleared before the delete and the handle is zeroed after it, so a second call finds a
  /// zero handle and does nothing. The disposing argument is not consulted.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFOptimizer(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The pointer argument is ignored. The native creation call leaves the new wrapper in
  /// SWIGObjectFactory, and Retrieve takes it back out. Because the pointer is an argument, the
  /// native call runs first when this is nested in a constructor initializer.
  /// </summary>
  internal static PDFOptimizer ConstructorRetrieve(global::System.IntPtr ignored) {
    return (PDFOptimizer)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Takes over the retrieved wrapper's handle and moves ownership here by clearing rhs's flag, so
  /// rhs can be collected without deleting the native object. A null rhs gives an empty, non-owning
  /// wrapper.
  /// </summary>
  internal PDFOptimizer(PDFOptimizer rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  internal enum InternalConstruct {
    Signifier
  }

  public PDFOptimizer() : this(ConstructorRetrieve(PDFLPINVOKE.new_PDFOptimizer()), InternalConstruct.Signifier) {
    // A failure reported by the native constructor is rethrown only after the handle has been
    // taken over.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetOption(OptimizerOption arg0, bool arg1) {
    // The enum crosses the boundary as its int value.
    PDFLPINVOKE.PDFOptimizer_SetOption(swigCPtr, (int)arg0, arg1);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetRecompressionType(CompressImageType arg0, CompressionType arg1) {
    PDFLPINVOKE.PDFOptimizer_SetRecompressionType(swigCPtr, (int)arg0, (int)arg1);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetCompressionQuality(CompressImageType arg0, CompressQuality arg1) {
    PDFLPINVOKE.PDFOptimizer_SetCompressionQuality(swigCPtr, (int)arg0, (int)arg1);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Optimize(Document arg0, string arg1) {
    PDFLPINVOKE.PDFOptimizer_Optimize(swigCPtr, Document.getCPtr(arg0), arg1);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
