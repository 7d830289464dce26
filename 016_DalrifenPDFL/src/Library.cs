/*
 * Creates and controls a native Library object from .NET. The public constructor passes font
 * paths, three path strings and an int to the native side and takes ownership of the object that
 * comes back. DefaultTempPath and Terminate act on the held handle, while APDFLVersion needs no
 * instance. Each call throws any error the native side left pending, and the native object is
 * deleted on Dispose or finalization only while it is owned.
 */
namespace Dalrifen.PDFL {

public class Library : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Library(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Library obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Library() {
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
          PDFLPINVOKE.delete_Library(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static Library ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Library)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal Library(Library rhs, InternalConstruct signifier) {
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

  /// <summary>
  /// fontPaths is wrapped in a new StringVector, and that vector's handle is what gets passed. The
  /// native call's return value is ignored; the created object comes from ConstructorRetrieve, and
  /// the transfer constructor takes over its handle and ownership before the pending-error check
  /// runs.
  /// </summary>
  public Library(global::System.Collections.Generic.IList<string> fontPaths, string cmapPath, string unicodePath, string colorProfilesPath, int arg4) : this(ConstructorRetrieve(PDFLPINVOKE.new_Library(StringVector.getCPtr(new StringVector(fontPaths)), cmapPath, unicodePath, colorProfilesPath, arg4)), InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public string DefaultTempPath {
    set {
      PDFLPINVOKE.Library_DefaultTempPath_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public void Terminate() {
    PDFLPINVOKE.Library_Terminate(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// This member is static, so it reads through PDFLPINVOKE without any handle and works with no
  /// Library instance.
  /// </summary>
  public static string APDFLVersion {
    get {
      string ret = PDFLPINVOKE.Library_APDFLVersion_get();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
