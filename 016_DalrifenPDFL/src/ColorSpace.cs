namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

/** @brief A ColorSpace object that represents a standard color space.

  @remark Derived classes are subordinate to the VersionedDocument to which they belong. Changes in one may affect data 
  in the other.
  */
public class ColorSpace : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal ColorSpace(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ColorSpace obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Finalizer path: DisposeChildren is skipped and only the native object is deleted.
  /// </summary>
  ~ColorSpace() {
    Dispose(false);
  }

  /** @brief Makes this ColorSpace eligible for garbage collection */
  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /** @brief Releases any resources this ColorSpace references

  @param[in] disposing true if disposing explicitly, false when destroyed during garbage collection
  */
  public virtual void Dispose(bool disposing) {
    // The lock serialises Dispose calls so the native delete runs at most once.
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          // The flag is cleared before the delete, so a repeated Dispose skips the delete.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ColorSpace(swigCPtr);
        }
        // The handle is zeroed whether or not this wrapper owned it.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Each read builds a new NamedColorSpace, so two reads are different references. Compare them
  /// with == or Equals, not ReferenceEquals.
  /// </summary>
  public static ColorSpace DeviceRGB { get { return new NamedColorSpace("DeviceRGB", true); } }
  public static ColorSpace DeviceRGBA { get { return new NamedColorSpace("DeviceRGBA", true); } }
  public static ColorSpace DeviceGray { get { return new NamedColorSpace("DeviceGray", true); } }
  public static ColorSpace DeviceCMYK { get { return new NamedColorSpace("DeviceCMYK", true); } }
  public static ColorSpace Lab { get { return new NamedColorSpace("Lab", true); } }
  public static ColorSpace LabA { get { return new NamedColorSpace("LabA", true); } }

  public static bool operator ==(ColorSpace a, ColorSpace b)
  {
      // The same reference, including both null, is equal without a native call.
      if ((object)a == (object)b) return true;

      // When exactly one side is null, the two are unequal.
      if ((object)a == null || (object)b == null)
          return false;

      return a.Equals(b);
  }

  public static bool operator !=(ColorSpace a, ColorSpace b)
  {
      return !(a == b);
  }

/** @cond included_for_C_code */
/***INTERNAL METHODS:   The methods below can be seen in the generated interfaces but are for internal use and should NOT be visible in documentation *****/

  internal static ColorSpace ConstructorRetrieve(global::System.IntPtr ignored) {
    return (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

// Move ownership of the object represented by rhs to lhs
  internal ColorSpace(ColorSpace rhs, InternalConstruct signifier) {
/* If rhs is null, lhs should be null. */
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  internal enum InternalConstruct {
    Signifier
  }

/** @endcond */
/***END OF INTERNAL METHODS *****/

  public override bool Equals(object obj) {
    if (ReferenceEquals(this, obj)) {
      return true;
    }

    if (ReferenceEquals(obj, null)) {
      return false;
    }

    // Only wrappers of the exact same runtime type are compared natively. A derived type never
    // equals its base type here, even when both wrap the same native object.
    if (obj.GetType() != this.GetType()) {
      return false;
    }

    return SameTypeEquals((ColorSpace) obj);
  }

  /** @cond included_for_C_code */
  internal bool SameTypeEquals(ColorSpace other) {
    // A null other is passed as a zero handle. Equals never passes null, because it rejects null
    // first.
    bool ret = PDFLPINVOKE.ColorSpace_SameTypeEquals(swigCPtr, ColorSpace.getCPtr(other));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** @endcond */

  /** @brief Gets the string that represents this ColorSpace, which is either standard or custom
  
  @return a string that represents this ColorSpace

  */
  public override string ToString() {
    string ret = PDFLPINVOKE.ColorSpace_ToString(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** @cond included_for_C_code */
  void DisposeChildren() {
    PDFLPINVOKE.ColorSpace_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @endcond */


  /** @cond included_for_C_code */
  /* Disable documentation */
  public int NumComponents {
    get {
      int ret = PDFLPINVOKE.ColorSpace_NumComponents_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @endcond */

  /** @endcond */

  /** @cond included_for_C_code */
  /* Disable documentation */
  public string Name {
    get {
      string ret = PDFLPINVOKE.ColorSpace_Name_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @endcond */

  /** @endcond */

  /** @cond included_for_C_code */
  public PDFObject PDFObject {
    get {
      // The result of the native call is not used. The PDFObject wrapper is taken from
      // SWIGObjectFactory right after the call.
      PDFLPINVOKE.ColorSpace_PDFObject_get(swigCPtr);
      Dalrifen.PDFL.PDFObject pDFObjectPtr = (Dalrifen.PDFL.PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return pDFObjectPtr;
    }
  }

  /** @endcond */

}

}
