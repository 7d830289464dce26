namespace Dalrifen.PDFL
{

using System;
using System.Runtime.InteropServices;

/// <summary>
/// This class provides a way for you to monitor the progress of a print operation and potentially to cancel that operation. To use it, derive a class from it and implement the Call method.
/// For more information, see Print Progress Procs "``Print_Progress_Proc_Class''" in the PDF Library Programming Guide.
/// </summary>
[Metadata.Director]
public partial class PrintProgressProc : global::System.IDisposable {
  /// <summary>
  /// Native object this wrapper fronts; it is zero once Dispose has run.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper is the one that must delete the native object; only one wrapper holds
  /// ownership at a time.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Internal constructor, used to define the underlying pointer object to be used by SWIG C in the PDFLib.cs file.  Clients will never use the second parameter.
  /// </summary>
  /// <param name="cPtr">Object reference for the underlying unmanaged SWIG C used internally in PDFLib.cs.</param>
  /// <param name="cMemoryOwn">If set to <c>true</c> c memory own.</param>
  internal PrintProgressProc(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    // Passing this into HandleRef keeps the wrapper from being collected while a native call that
    // uses the pointer is still running.
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// Internal access to HandleRef object.
  /// </summary>
  /// <returns>A HandleRef object.</returns>
  /// <param name="obj">PrintProgressProc wrapper object .</param>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PrintProgressProc obj) {
    // A null wrapper becomes a zero handle, so native code receives a null pointer instead of this
    // line throwing.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PrintProgressProc() {
    // Finalizer path: disposing is false, so DisposeChildren is skipped and only this object's
    // native side is deleted.
    Dispose(false);
  }

  /// <summary>
  /// Releases all resource used by the <see cref="Dalrifen.PDFL.PrintProgressProc"/> object.
  /// </summary>
  /// <remarks>Call <see cref="Dispose ()"/> when you are finished using the <see cref="Dalrifen.PDFL.PrintProgressProc"/>. The
  /// <see cref="Dispose ()"/> method leaves the <see cref="Dalrifen.PDFL.PrintProgressProc"/> in
  /// an unusable state. After calling <see cref="Dispose ()"/>, you must release all references to the
  /// <see cref="Dalrifen.PDFL.PrintProgressProc"/> so the garbage collector can reclaim the memory that
  /// the <see cref="Dalrifen.PDFL.PrintProgressProc"/> was occupying.</remarks>
  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Releases the underlying unmanaged object; child objects are released too when disposing is true.
  /// </summary>
  public virtual void Dispose(bool disposing) {
      // The lock serialises Dispose calls on one instance so the native delete runs at most once.
      lock(this) {
        if (swigCPtr.Handle != global::System.IntPtr.Zero) {
          if (swigCMemOwn) {
            if (disposing) {
              DisposeChildren();
            }
            // Ownership is dropped before the delete so a repeated Dispose never frees the same
            // native object twice.
            swigCMemOwn = false;
            PDFLPINVOKE.delete_PrintProgressProc(swigCPtr);
          }
          // Zeroed even when this wrapper never owned the object, which makes every later Dispose
          // a no-op.
          swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
        }
      }
    }

  internal static PrintProgressProc ConstructorRetrieve(global::System.IntPtr ignored) {
    // The pointer argument is ignored and the wrapper comes from the object factory, so the native
    // constructor call in the argument must run before Retrieve.
    return (PrintProgressProc) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// This method allows the Print job to proceed. Refer to PrintProgressStage for a full set of the stages.
  /// </summary>
  /// <param name="page">The current page being processed.</param>
  /// <param name="total">The total number of pages to be processed.</param>
  /// <param name="stagePercent">The percentage completion of the total print job.</param>
  /// <param name="info">Additional information that may be helpful such as error or warning messages.</param>
  /// <param name="stage">The stage of the print process.</param>
  [Metadata.Callback]
  public virtual void Call(int page, int total, float stagePercent, string info, PrintProgressStage stage) {
    // When a subclass overrides Call, the explicit base version runs, so base.Call inside the
    // override does not go back through the director into the override again.
    if (SwigDerivedClassHasMethod("Call", swigMethodTypes0)) PDFLPINVOKE.PrintProgressProc_CallSwigExplicitPrintProgressProc(swigCPtr, page, total, stagePercent, info, (int) stage); else PDFLPINVOKE.PrintProgressProc_Call(swigCPtr, page, total, stagePercent, info, (int) stage);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.PrintProgressProc_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
  /// <summary>
  /// Initialize a PrintProgressProc object.
  /// </summary>
  public PrintProgressProc() : this(ConstructorRetrieve(PDFLPINVOKE.new_PrintProgressProc()), new PrintProgressProc.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    // Connect only after the handle is set, because the connect call passes swigCPtr to native
    // code.
    SwigDirectorConnect();
  }

  internal enum InternalConstruct {
    Signifier
  }

  internal PrintProgressProc(PrintProgressProc rhs, PrintProgressProc.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    // rhs keeps the pointer but loses ownership, so exactly one wrapper deletes the native object.
    rhs.swigCMemOwn = false;
  }

  private void SwigDirectorConnect() {
    // Without an override no delegate is created and null is passed, so native code gets no
    // managed callback.
    if (SwigDerivedClassHasMethod("Call", swigMethodTypes0))
      swigDelegate0 = new SwigDelegatePrintProgressProc_0(SwigDirectorMethodCall);
    PDFLPINVOKE.PrintProgressProc_director_connect(swigCPtr, swigDelegate0);
  }

  private bool SwigDerivedClassHasMethod(string methodName, global::System.Type[] methodTypes) {
    global::System.Reflection.MethodInfo methodInfo = GetType().GetMethod(methodName,
            global::System.Reflection.BindingFlags.Public|global::System.Reflection.BindingFlags.NonPublic|global::System.Reflection.BindingFlags.Instance,
            null, methodTypes, null);
    // GetMethod finds the most-derived Call with this exact signature; this is true only when that
    // Call is declared in a subclass.
    bool hasDerivedMethod = methodInfo.DeclaringType.IsSubclassOf(typeof(PrintProgressProc));
    return hasDerivedMethod;
  }

  private void SwigDirectorMethodCall(int page, int total, float stagePercent, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="Dalrifen.PDFL.Utf8StringMarshaler")] string info, int stage) {
    // The int stage is cast without checking, so a native value with no PrintProgressStage member
    // still reaches Call.
    Call(page, total, stagePercent, info, (PrintProgressStage)stage);
  }

  /// <summary>
  /// Must match Call's parameter list exactly, or the lookup finds the base method and misses the
  /// override.
  /// </summary>
  private static global::System.Type[] swigMethodTypes0 = new global::System.Type[] { typeof(int), typeof(int), typeof(float), typeof(string), typeof(PrintProgressStage) };

  public delegate void SwigDelegatePrintProgressProc_0(int page, int total, float stagePercent, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="Dalrifen.PDFL.Utf8StringMarshaler")] string info, int stage);
  /// <summary>
  /// Held in a field so the GC keeps the delegate alive for as long as native code holds its
  /// function pointer.
  /// </summary>
  private SwigDelegatePrintProgressProc_0 swigDelegate0;
}
}
