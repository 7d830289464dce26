namespace Dalrifen.PDFL {
using System;
using System.Runtime.InteropServices;
using SkiaSharp;

/** @brief Converts between color profiles
 */
public class ColorValueConverter : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  /// <summary>
  /// cMemoryOwn decides whether Dispose deletes the native converter or only forgets the pointer.
  /// </summary>
  internal ColorValueConverter(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ColorValueConverter obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~ColorValueConverter() {
    Dispose(false);
  }

  /** @brief Release the resources associated with this tool */
  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  /** @brief Releases any resources this ColorValueConverter has associated with it.
    @param[in] disposing true if disposing explicitly, false when destroyed during garbage collection
  */
  public virtual void Dispose(bool disposing) {
    // The lock serialises Dispose calls so delete_ColorValueConverter runs at most once.
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            // Children are released only on an explicit Dispose, never from the finalizer.
            DisposeChildren();
          }
          // Ownership is cleared before the delete, so a repeated Dispose cannot delete twice.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_ColorValueConverter(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

/** @cond included_for_C_code */
/***INTERNAL METHODS:   The methods below can be seen in the generated interfaces but are for internal use and should NOT be visible in documentation *****/

  internal static ColorValueConverter ConstructorRetrieve(global::System.IntPtr ignored) {
    return (ColorValueConverter)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

// Move ownership of the object represented by rhs to lhs
  internal ColorValueConverter(ColorValueConverter rhs, InternalConstruct signifier) {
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
/** @cond */
  /** @brief Converts values from the input ColorProfile to the output ColorProfile. 
     *
     *
     *<em> <para> 8.0.0</para></em>
     *
     *There must be enough data in the vector inputValueSets for the input color profile.
     *
     * @param sourceColorProfile The ColorProfile that the inputValues are associated with.
     * @param destinationColorProfile The ColorProfile to convert the values of inputValues.
     * @param intent The RenderIntent used to convert the input values. 
     * @param numberOfInputValueSets The maximum number of sets of data converted  
     * @param inputValueSets The byte values to be converted. 
     
     * @returns output The converted values.
     */
  
  public byte[] ConvertValues(ColorProfile sourceColorProfile, ColorProfile destinationColorProfile, RenderIntent intent, uint numberOfInputValueSets, byte[] inputValueSets) {
    // The input bytes reach native code in a ByteVector. This method owns the result vector (true)
    // and frees it at the end of the using block, so the result is copied out before the block
    // ends. With a three-component source profile and one byte per component, 4 value sets need at
    // least 12 input bytes.
    using (var data = new ByteVector(PDFLPINVOKE.ColorValueConverter_ConvertValues__SWIG_0(swigCPtr, (int)sourceColorProfile, (int)destinationColorProfile, (int)intent, numberOfInputValueSets, ByteVector.getCPtr(new ByteVector(inputValueSets))), true))
    {
        // The check sits inside the using block, so the result vector is still freed when a native
        // error is rethrown.
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        // The output length comes from the native result. It is not computed from the input length
        // or from numberOfInputValueSets.
        var outBytes = new Byte[data.Count];
        // An empty result gives a zero-length array, and data.Base is not read.
        if (data.Count > 0)
        {
            Marshal.Copy(data.Base, outBytes, 0, data.Count);
        }
        return outBytes;
    }
  }

  /** @cond included_for_C_code */
  /** @brief Converts values from the input ColorProfile to the output ColorProfile. 
     *
     *
     *<em> <para> 8.0.0</para></em>
     *
     *There must be enough data in the vector inputValueSets for the input color profile.
     *
     * @param sourceColorProfilePath The path of the color profile that the inputValues are associated with.
     * @param destinationColorProfile The ColorProfile to convert the values of inputValues.
     * @param intent The RenderIntent used to convert the input values. 
     * @param numberOfInputValueSets The maximum number of sets of data converted  
     * @param inputValueSets The byte values to be converted. 
     
     * @returns output The converted values.
     */
  
  public byte[] ConvertValues(string sourceColorProfilePath, ColorProfile destinationColorProfile, RenderIntent intent, uint numberOfInputValueSets, byte[] inputValueSets) {
    // Same flow as above, but the source profile is named by a file path handed to native code as
    // given.
    using (var data = new ByteVector(PDFLPINVOKE.ColorValueConverter_ConvertValues__SWIG_1(swigCPtr, sourceColorProfilePath, (int)destinationColorProfile, (int)intent, numberOfInputValueSets, ByteVector.getCPtr(new ByteVector(inputValueSets))), true))
    {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        var outBytes = new Byte[data.Count];
        if (data.Count > 0)
        {
            Marshal.Copy(data.Base, outBytes, 0, data.Count);
        }
        return outBytes;
    }
  }

  /** @cond included_for_C_code */
  /** @brief Converts values from the input ColorProfile to the output ColorProfile. 
     *
     *
     *<em> <para> 8.0.0</para></em>
     *
     *There must be enough data in the vector inputValueSets for the input color profile.
     *
     * @param sourceColorProfile The ColorProfile that the inputValues are associated with.
     * @param destinationColorProfilePath The path of the color profile to convert the values of inputValues.
     * @param intent The RenderIntent used to convert the input values. 
     * @param numberOfInputValueSets The maximum number of sets of data converted  
     * @param inputValueSets The byte values to be converted. 
     
     * @returns output The converted values.
     */
  
  public byte[] ConvertValues(ColorProfile sourceColorProfile, string destinationColorProfilePath, RenderIntent intent, uint numberOfInputValueSets, byte[] inputValueSets) {
    // Same flow as above, but the destination profile is named by a file path.
    using (var data = new ByteVector(PDFLPINVOKE.ColorValueConverter_ConvertValues__SWIG_2(swigCPtr, (int)sourceColorProfile, destinationColorProfilePath, (int)intent, numberOfInputValueSets, ByteVector.getCPtr(new ByteVector(inputValueSets))), true))
    {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        var outBytes = new Byte[data.Count];
        if (data.Count > 0)
        {
            Marshal.Copy(data.Base, outBytes, 0, data.Count);
        }
        return outBytes;
    }
  }

  /** @cond included_for_C_code */
  /** @brief Converts values from the input ColorProfile to the output ColorProfile. 
     *
     *
     *<em> <para> 8.0.0</para></em>
     *
     *There must be enough data in the vector inputValueSets for the input color profile.
     *
     * @param sourceColorProfilePath The path of the color profile that the inputValues are associated with.
     * @param destinationColorProfilePath The path of the color profile to convert the values of inputValues.
     * @param intent The RenderIntent used to convert the input values. 
     * @param numberOfInputValueSets The maximum number of sets of data converted  
     * @param inputValueSets The byte values to be converted. 
     
     * @returns output The converted values.
     */
  
  public byte[] ConvertValues(string sourceColorProfilePath, string destinationColorProfilePath, RenderIntent intent, uint numberOfInputValueSets, byte[] inputValueSets) {
    // Same flow as above, with both profiles named by file paths.
    using (var data = new ByteVector(PDFLPINVOKE.ColorValueConverter_ConvertValues__SWIG_3(swigCPtr, sourceColorProfilePath, destinationColorProfilePath, (int)intent, numberOfInputValueSets, ByteVector.getCPtr(new ByteVector(inputValueSets))), true))
    {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        var outBytes = new Byte[data.Count];
        if (data.Count > 0)
        {
            Marshal.Copy(data.Base, outBytes, 0, data.Count);
        }
        return outBytes;
    }
  }

  /** @endcond */

  /** @endcond */

  void DisposeChildren() {
    PDFLPINVOKE.ColorValueConverter_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @endcond */

  /** @brief Creates a ColorValueConverter object
   *
   *
   *<em> <para> 8.0.0</para></em>
   *
   */
  public ColorValueConverter() : this(ConstructorRetrieve(PDFLPINVOKE.new_ColorValueConverter()), InternalConstruct.Signifier) {
    // A native error during construction surfaces here, after the wrapper has already been taken
    // from SWIGObjectFactory.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

}

}
