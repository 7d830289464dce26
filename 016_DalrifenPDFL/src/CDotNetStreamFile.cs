/*
 * Lets managed code act as a byte stream for the native library. The constructor creates a native
 * object, and SwigDirectorConnect uses reflection to find which of read, write, endOfFile, seek,
 * position and Call a subclass overrides. It hands the native side one delegate per override and
 * leaves the rest null, so native requests reach those overrides. Each public method picks one of
 * two native entries depending on whether it is overridden. Dispose deletes the native object only
 * while this wrapper owns it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

[Dalrifen.Metadata.Director]
internal class CDotNetStreamFile : global::System.IDisposable {
  /// <summary>
  /// Native object handle; it becomes a zero handle once disposed, which makes later Dispose calls
  /// do nothing.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper must delete the native object; it is cleared just before deletion, so
  /// deletion happens at most once.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Delegates for overridden methods, passed to native code; storing them in fields keeps each one
  /// referenced for as long as this object lives. A method that is not overridden leaves its
  /// delegate null.
  /// </summary>
  private SwigDelegateCDotNetStreamFile_0 swigDelegate0;
  private SwigDelegateCDotNetStreamFile_1 swigDelegate1;
  private SwigDelegateCDotNetStreamFile_2 swigDelegate2;
  private SwigDelegateCDotNetStreamFile_3 swigDelegate3;
  private SwigDelegateCDotNetStreamFile_4 swigDelegate4;
  private SwigDelegateCDotNetStreamFile_5 swigDelegate5;

  internal CDotNetStreamFile(nint cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(CDotNetStreamFile obj) {
    // A null wrapper maps to a zero handle for native calls.
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  ~CDotNetStreamFile() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Runs under a lock on this object; DisposeChildren runs only on explicit disposal, never from
  /// the finalizer.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_CDotNetStreamFile(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Order matters: the native object must exist and no native error may be pending before the
  /// delegates are connected to it.
  /// </summary>
  public CDotNetStreamFile() : this(PDFLPINVOKE.new_CDotNetStreamFile(), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    SwigDirectorConnect();
  }

  /// <summary>
  /// The explicit native entry is used when a subclass overrides read and the plain one otherwise;
  /// every virtual method below makes the same choice. The returned native vector is owned and
  /// freed at the end of the using block, after its bytes are copied; a zero count skips
  /// Marshal.Copy and yields an empty array.
  /// </summary>
  public virtual byte[] read(uint count) {
      using( ByteVector b = new ByteVector( SwigDerivedClassHasMethod("read", swigMethodTypes0) ? PDFLPINVOKE.CDotNetStreamFile_readSwigExplicitCDotNetStreamFile(swigCPtr, count) : PDFLPINVOKE.CDotNetStreamFile_read(swigCPtr, count), true ) ) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
          byte[] arr = new byte[b.Count];
          if( b.Count != 0 ) {
              Marshal.Copy( b.Base, arr, 0, b.Count );
          }
          return arr;
      }
  }

  public virtual void write(byte[] arg0) {
    if (SwigDerivedClassHasMethod("write", swigMethodTypes1)) PDFLPINVOKE.CDotNetStreamFile_writeSwigExplicitCDotNetStreamFile(swigCPtr, ByteVector.getCPtr(new ByteVector(arg0))); else PDFLPINVOKE.CDotNetStreamFile_write(swigCPtr, ByteVector.getCPtr(new ByteVector(arg0)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public virtual ulong endOfFile() {
    ulong ret = SwigDerivedClassHasMethod("endOfFile", swigMethodTypes2) ? PDFLPINVOKE.CDotNetStreamFile_endOfFileSwigExplicitCDotNetStreamFile(swigCPtr) : PDFLPINVOKE.CDotNetStreamFile_endOfFile(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public virtual void seek(ulong pos) {
    if (SwigDerivedClassHasMethod("seek", swigMethodTypes3)) PDFLPINVOKE.CDotNetStreamFile_seekSwigExplicitCDotNetStreamFile(swigCPtr, pos); else PDFLPINVOKE.CDotNetStreamFile_seek(swigCPtr, pos);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public virtual ulong position() {
    ulong ret = SwigDerivedClassHasMethod("position", swigMethodTypes4) ? PDFLPINVOKE.CDotNetStreamFile_positionSwigExplicitCDotNetStreamFile(swigCPtr) : PDFLPINVOKE.CDotNetStreamFile_position(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  [Dalrifen.Metadata.Callback]
  public virtual void Call(int phony) {
    if (SwigDerivedClassHasMethod("Call", swigMethodTypes5)) PDFLPINVOKE.CDotNetStreamFile_CallSwigExplicitCDotNetStreamFile(swigCPtr, phony); else PDFLPINVOKE.CDotNetStreamFile_Call(swigCPtr, phony);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.CDotNetStreamFile_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public delegate nint SwigDelegateCDotNetStreamFile_0(uint count);

  public delegate void SwigDelegateCDotNetStreamFile_1(nint arg0);

  public delegate ulong SwigDelegateCDotNetStreamFile_2();

  public delegate void SwigDelegateCDotNetStreamFile_3(ulong pos);

  public delegate ulong SwigDelegateCDotNetStreamFile_4();

  public delegate void SwigDelegateCDotNetStreamFile_5(int phony);

  /// <summary>
  /// Builds a delegate only for each overridden method, then passes all six, some possibly null, in
  /// one native call.
  /// </summary>
  private void SwigDirectorConnect() {
    if (SwigDerivedClassHasMethod("read", swigMethodTypes0))
      swigDelegate0 = new SwigDelegateCDotNetStreamFile_0(SwigDirectorMethodread);
    if (SwigDerivedClassHasMethod("write", swigMethodTypes1))
      swigDelegate1 = new SwigDelegateCDotNetStreamFile_1(SwigDirectorMethodwrite);
    if (SwigDerivedClassHasMethod("endOfFile", swigMethodTypes2))
      swigDelegate2 = new SwigDelegateCDotNetStreamFile_2(SwigDirectorMethodendOfFile);
    if (SwigDerivedClassHasMethod("seek", swigMethodTypes3))
      swigDelegate3 = new SwigDelegateCDotNetStreamFile_3(SwigDirectorMethodseek);
    if (SwigDerivedClassHasMethod("position", swigMethodTypes4))
      swigDelegate4 = new SwigDelegateCDotNetStreamFile_4(SwigDirectorMethodposition);
    if (SwigDerivedClassHasMethod("Call", swigMethodTypes5))
      swigDelegate5 = new SwigDelegateCDotNetStreamFile_5(SwigDirectorMethodCall);
    PDFLPINVOKE.CDotNetStreamFile_director_connect(swigCPtr, swigDelegate0, swigDelegate1, swigDelegate2, swigDelegate3, swigDelegate4, swigDelegate5);
  }

  /// <summary>
  /// Finds the method with exactly these parameter types on the runtime type and reports whether it
  /// is declared in a subclass. Example: a subclass overriding read(uint) yields that subclass as
  /// the declaring type, so this returns true; a plain CDotNetStreamFile returns false.
  /// </summary>
  private bool SwigDerivedClassHasMethod(string methodName, Type[] methodTypes) {
    var methodInfo = GetType().GetMethod(methodName, global::System.Reflection.BindingFlags.Public | global::System.Reflection.BindingFlags.NonPublic | global::System.Reflection.BindingFlags.Instance, null, methodTypes, null);
    bool hasDerivedMethod = methodInfo.DeclaringType.IsSubclassOf(typeof(CDotNetStreamFile));
    return hasDerivedMethod;
  }

  /// <summary>
  /// Called from native code: runs read, possibly overridden, copies the bytes into a new native
  /// vector and returns its handle via referenceReturnedValue.
  /// </summary>
  private nint SwigDirectorMethodread(uint count) {
    return ( PDFLPINVOKE.referenceReturnedValue( ByteVector.getCPtr(new ByteVector(read(count))) ) ).Handle;
  }

  /// <summary>
  /// The incoming native vector is wrapped without ownership, so it is never deleted here; its
  /// bytes are copied out for write.
  /// </summary>
  private void SwigDirectorMethodwrite(nint arg0) {
    write(new ByteVector(arg0, false).CopyArray());
  }

  private ulong SwigDirectorMethodendOfFile() {
    return endOfFile();
  }

  private void SwigDirectorMethodseek(ulong pos) {
    seek(pos);
  }

  private ulong SwigDirectorMethodposition() {
    return position();
  }

  private void SwigDirectorMethodCall(int phony) {
    Call(phony);
  }

  // Method signatures for overriding
  private static Type[] swigMethodTypes0 = new Type[] { typeof(uint) };
  /// <summary>
  /// Each array must match the parameter list of its public method for the exact-signature lookup
  /// in SwigDerivedClassHasMethod.
  /// </summary>
  private static Type[] swigMethodTypes1 = new Type[] { typeof(byte[]) };
  private static Type[] swigMethodTypes2 = new Type[] {  };
  private static Type[] swigMethodTypes3 = new Type[] { typeof(ulong) };
  private static Type[] swigMethodTypes4 = new Type[] {  };
  private static Type[] swigMethodTypes5 = new Type[] { typeof(int) };
}

}
