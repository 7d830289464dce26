/*
 * Wraps a native ink record. Its colorant name, process flag, screen frequency, angle, density,
 * type, preview option and alias are read-write properties, and its RGB and CMYK values are
 * read-only. Each accessor calls the matching PDFLPINVOKE function on the held handle, then
 * rethrows any exception the native side left pending. The wrapper deletes the native object only
 * while swigCMemOwn is true. Dispose, the finalizer and the adopting constructor move that flag
 * rather than duplicate it, so the native object is deleted once.
 */
using System;
using System.Runtime.InteropServices;
namespace Dalrifen.PDFL {
public partial class Ink : IDisposable {
  private HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native object. It is protected so that derived wrappers
  /// can test and clear it in their own Dispose.
  /// </summary>
  protected bool swigCMemOwn;

  internal Ink(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Ink obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// The finalizer passes false, so DisposeChildren, which can throw a pending native exception, is
  /// not run on the finalizer thread.
  /// </summary>
  ~Ink() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    // After an explicit dispose the native object is already released, so finalization is
    // suppressed.
    GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // Clearing the flag before delete_Ink means a second Dispose only zeroes the handle.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Ink(swigCPtr);
        }
        // Non-owning wrappers also reach this line: their handle is dropped without freeing the
        // native object.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  internal static Ink ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Ink)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }
  /// <summary>
  /// Its only role here is as a parameter type that selects the adopting constructor below instead
  /// of the pointer constructor.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Takes over rhs's native pointer together with its ownership flag and leaves rhs non-owning.
  /// When both wrappers are later disposed, only this one calls delete_Ink. A null rhs gives an
  /// empty, non-owning wrapper.
  /// </summary>
  internal Ink(Ink rhs, Ink.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Ink_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
}
  public byte[] ColorantNameArray {
    get {
      // The native byte vector is owned by tmp and freed when the using block ends, so its bytes
      // must be copied out inside the block.
      using (ByteVector tmp = new ByteVector(PDFLPINVOKE.Ink_ColorantNameArray_get(swigCPtr), true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        byte[] ret = new byte[tmp.Count];
        // An empty vector yields a zero-length array without reading tmp.Base; for example, Count
        // 0 skips Marshal.Copy and returns new byte[0].
        if (tmp.Count > 0)
          Marshal.Copy(tmp.Base, ret, 0, tmp.Count);
        return ret;
      }
    }
  }

  public string ColorantName {
    get {
      // The string is marshalled from the native getter; the setter below sends the managed string
      // back the same way.
      string ret = PDFLPINVOKE.Ink_ColorantName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_ColorantName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public bool IsProcessColor {
    get {
      bool ret = PDFLPINVOKE.Ink_IsProcessColor_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_IsProcessColor_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public double Frequency {
    get {
      double ret = PDFLPINVOKE.Ink_Frequency_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_Frequency_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public double Angle {
    get {
      double ret = PDFLPINVOKE.Ink_Angle_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_Angle_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public double Density {
    get {
      double ret = PDFLPINVOKE.Ink_Density_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_Density_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public InkTypes InkType {
    get {
      // The enum crosses as an int in both directions; a native value with no matching InkTypes
      // member still casts without error.
      InkTypes ret = (InkTypes)PDFLPINVOKE.Ink_InkType_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_InkType_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public SeparationPreviewOptions PreviewOption {
    get {
      // SeparationPreviewOptions is also passed as an int, using the same cast pattern as InkType.
      SeparationPreviewOptions ret = (SeparationPreviewOptions)PDFLPINVOKE.Ink_PreviewOption_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_PreviewOption_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public string Alias {
    get {
      string ret = PDFLPINVOKE.Ink_Alias_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.Ink_Alias_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  /// <summary>
  /// Red, Green and Blue are exposed only as getters here, as ints, while the CMYK components below
  /// are doubles.
  /// </summary>
  public int Red {
    get {
      int ret = PDFLPINVOKE.Ink_Red_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int Green {
    get {
      int ret = PDFLPINVOKE.Ink_Green_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int Blue {
    get {
      int ret = PDFLPINVOKE.Ink_Blue_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Cyan, Magenta, Yellow and Black are read-only doubles fetched from the native object on every
  /// access.
  /// </summary>
  public double Cyan {
    get {
      double ret = PDFLPINVOKE.Ink_Cyan_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double Magenta {
    get {
      double ret = PDFLPINVOKE.Ink_Magenta_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double Yellow {
    get {
      double ret = PDFLPINVOKE.Ink_Yellow_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double Black {
    get {
      double ret = PDFLPINVOKE.Ink_Black_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
