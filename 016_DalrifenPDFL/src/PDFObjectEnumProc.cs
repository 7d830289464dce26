/*
 * Lets managed code supply the enumeration callback that PDFObject.EnumPDFObjects accepts. The
 * constructor creates a native director object and, when a subclass overrides Call, connects a
 * delegate so that native calls reach that override with both pointers wrapped as PDFObject.
 * Ownership of the native object moves through the InternalConstruct constructor, and disposal
 * deletes it only while this wrapper owns it.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

/**
 * A class consumers can derive from and pass in to \a PDFObject::EnumPDFObjects().
 */
[Dalrifen.Metadata.Director()]
public partial class PDFObjectEnumProc : IDisposable {
  private HandleRef swigCPtr;
  protected bool swigCMemOwn;
  /// <summary>
  /// Holds the connected delegate so it stays reachable for as long as native code may invoke it;
  /// it stays null when no subclass overrides Call.
  /// </summary>
  private SwigDelegatePDFObjectEnumProc_0 swigDelegate0;

  internal PDFObjectEnumProc(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(PDFObjectEnumProc obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~PDFObjectEnumProc() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Deletes the native object only if this wrapper owns it, but clears the handle in either case,
  /// so a second call does nothing; DisposeChildren runs only on explicit disposal, not from the
  /// finalizer.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {

          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_PDFObjectEnumProc(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  static internal PDFObjectEnumProc ConstructorRetrieve(IntPtr ignored) {
    return (PDFObjectEnumProc)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Takes over the handle and ownership of rhs and clears the flag on rhs, so only one wrapper
  /// ever deletes the native object.
  /// </summary>
  internal PDFObjectEnumProc(PDFObjectEnumProc rhs, InternalConstruct signifier) {
    if (rhs != null) {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    }
  }

  /// <summary>
  /// Chooses between the two native entry points based on whether the runtime type overrides Call;
  /// an override that calls base.Call goes through the explicit entry.
  /// </summary>
  [Dalrifen.Metadata.Callback()]
  public virtual bool Call(PDFObject pdfObject, PDFObject pdfObjectValue) { bool ret = (SwigDerivedClassHasMethod("Call", swigMethodTypes0)) ? PDFLPINVOKE.PDFObjectEnumProc_CallSwigExplicitPDFObjectEnumProc(swigCPtr, PDFObject.getCPtr(pdfObject), PDFObject.getCPtr(pdfObjectValue)) : PDFLPINVOKE.PDFObjectEnumProc_Call(swigCPtr, PDFObject.getCPtr(pdfObject), PDFObject.getCPtr(pdfObjectValue)); if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve(); return ret; }

  private void DisposeChildren() {
    PDFLPINVOKE.PDFObjectEnumProc_DisposeChildren(swigCPtr);if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// ConstructorRetrieve ignores the new pointer and takes the wrapper from the object factory; its
  /// handle is copied in first, because SwigDirectorConnect needs swigCPtr set.
  /// </summary>
  public PDFObjectEnumProc() : this(ConstructorRetrieve(PDFLPINVOKE.new_PDFObjectEnumProc()), default(InternalConstruct)) { if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    SwigDirectorConnect();
  }

  private void SwigDirectorConnect() {
    if (SwigDerivedClassHasMethod("Call", swigMethodTypes0))
      swigDelegate0 = new SwigDelegatePDFObjectEnumProc_0(SwigDirectorMethodCall);
    PDFLPINVOKE.PDFObjectEnumProc_director_connect(swigCPtr, swigDelegate0);
  }

  /// <summary>
  /// Looks up Call with the exact parameter types; for a plain PDFObjectEnumProc the declaring type
  /// is the class itself, and IsSubclassOf returns false for the same type.
  /// </summary>
  private bool SwigDerivedClassHasMethod(string methodName, Type[] methodTypes) {
    System.Reflection.MethodInfo methodInfo = GetType().GetMethod(methodName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance, null, methodTypes, null);
    bool hasDerivedMethod = methodInfo.DeclaringType.IsSubclassOf(typeof(PDFObjectEnumProc));
    return hasDerivedMethod;
  }

  /// <summary>
  /// Converts the raw native pointers into PDFObject wrappers before dispatching to the managed
  /// Call.
  /// </summary>
  private bool SwigDirectorMethodCall(IntPtr pdfObject, IntPtr pdfObjectValue) {
    return Call(PDFObject.fromCPtr(pdfObject), PDFObject.fromCPtr(pdfObjectValue));
  }

  private static Type[] swigMethodTypes0 = new Type[] { typeof(PDFObject), typeof(PDFObject) };
    public delegate bool SwigDelegatePDFObjectEnumProc_0(IntPtr pdfObject, IntPtr pdfObjectValue);
}
}
