/*
 * Wraps a native image element and exposes its pixels, metadata and editing operations. Images are
 * built from a file name, from a .NET Stream wrapped in StreamFile, or from either source plus a
 * Document. Every member passes swigCPtr to a native function and rethrows pending native errors.
 * Object results arrive through the object factory, and byte or list results are copied out of
 * owned native vectors. The SKBitmap getter converts pixels to SkiaSharp. It uses ColorSpace,
 * NumberComponents, Width and Height to choose a colour type, then has the native side fill a
 * managed buffer that becomes the bitmap's pixel memory.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

using SkiaSharp;

public class Image : Element {
  private HandleRef swigCPtr;

  internal Image(IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Image_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  internal static HandleRef getCPtr(Image obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Same ordering as the other wrappers: children go first and only on explicit disposal,
  /// ownership is cleared before the delete, then the handle is zeroed so repeated calls do
  /// nothing.
  /// </summary>
  public override void Dispose(Boolean disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if(swigCMemOwn) {
          if(disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Image(swigCPtr);
        }
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

/// <summary>
/// Builds a new SKBitmap on every get. Width, Height, NumberComponents and ColorSpace each make a
/// native call, and are read several times per get.
/// </summary>
public SKBitmap SKBitmap { // property
  get {
    SKColorType tempColorType;
    SKBitmap skImage = null;
    tempColorType = SKColorType.Gray8;
    // Indexed and Separation images always get the platform colour type, whatever NumberComponents
    // reports.
    if (ColorSpace.Name == "Indexed" || ColorSpace.Name == "Separation") {
      skImage = new SKBitmap(Width, Height, false);
      tempColorType = SKImageInfo.PlatformColorType;
    }
    else {
      // For other colour spaces, 1 component gives an 8-bit grey bitmap, and 3 or 4 give the
      // platform colour type.
      switch (NumberComponents) {
        case 1:
          skImage = new SKBitmap(Width, Height, SKColorType.Gray8, SKAlphaType.Unpremul);
          tempColorType = SKColorType.Gray8;
          break;
        case 3:
          skImage = new SKBitmap(Width, Height, false);
          tempColorType = SKImageInfo.PlatformColorType;
          break;
        case 4:
          // The 4th channel of the Image should be alpha.  4th channel not connected
          // to alpha can be added.
          skImage = new SKBitmap(Width, Height, false);
          tempColorType = SKImageInfo.PlatformColorType;
          break;
        // Any other count, such as 2 or 5, throws here, before memory pressure is added or pixels
        // are read.
        default:
          throw new ApplicationException("Unsupported image (component count is not 1, 3 or 4)");
      }
    }

    // Large image data can be big enough to invoke the .NET Garbage Collector
    // heuristics.  Add memory pressure to indicate that the environment is using
    // more resources than it would typically.
    //
    // There is much more detail on this topic, but this is outside of the pay grade
    // for this code.  Instead of reading this code, please visit the urls below and
    // educate yourself before attempting to change this code
    //
    // https://blogs.msdn.microsoft.com/ansonh/2009/09/23/avoiding-apppooltimeout-on-image-resizing/
    // https://blogs.msdn.microsoft.com/ansonh/2008/07/29/wrapping-native-resources-and-gc-addmemorypressure-removememorypressure/
    // https://msdn.microsoft.com/en-us/library/system.gc.addmemorypressure.aspx
    // https://msdn.microsoft.com/en-us/library/system.gc.removememorypressure.aspx
    long memoryPressure = (long) Width * Height * NumberComponents;
    // For example, 4000 x 3000 x 3 = 36,000,000 is used as is, while 40000 x 20000 x 3 =
    // 2,400,000,000 is clamped. The long cast on Width keeps that product from overflowing int.
    if (memoryPressure > 1879048191) { // limit hardcoded due .NET Framework issues with values >= 1879048192
      memoryPressure = 1879048191;
    }

    bool isAdded = false;

    try {
      // A zero product, from a zero width or height, is skipped, because GC.AddMemoryPressure
      // rejects values that are not positive.
      if (memoryPressure > 0) {
        GC.AddMemoryPressure(memoryPressure);
        isAdded = true;
      }

      // The array length sets the limit the native copy may write into.
      byte[] managedArray = skImage.Bytes;
      // The native copy is told to write blue-first order only when the platform colour type is
      // Bgra8888.
      bool skIsBGR = tempColorType == SKColorType.Bgra8888;
      SKGetData(managedArray, (uint) managedArray.Length, skIsBGR);

      // The array is pinned so its address stays fixed while Skia reads it as pixel memory. The
      // release delegate passed to InstallPixels frees the pin when Skia releases those pixels.
      GCHandle managedArrayPinned = GCHandle.Alloc(managedArray, GCHandleType.Pinned);
      // Alpha is declared unpremultiplied for every case, matching the Gray8 bitmap created above.
      SKImageInfo imageInfo = new SKImageInfo(Width, Height, tempColorType, SKAlphaType.Unpremul);
      skImage.InstallPixels(imageInfo, managedArrayPinned.AddrOfPinnedObject(), imageInfo.RowBytes, (address, context) =>
          {
              managedArrayPinned.Free();
          }, null);
    }
    finally {
      // Pressure is removed when the getter returns or throws, so it spans only this call.
      if (isAdded == true) {
        GC.RemoveMemoryPressure(memoryPressure);
      }
    }

    return skImage;
  }
  } 

  // an ugly hack.
  private StreamFile sf;

  /// <summary>
  /// The StreamFile is kept in this Image's sf field, so it stays referenced for as long as the
  /// Image is. The bool parameter only tells the private overload apart from the public one.
  /// </summary>
  public Image(System.IO.Stream stream) : this(new StreamFile(stream), true) {
      /* Empty body */
  }
  /// <summary>
  /// The StreamFile is cast to CDotNetStreamFile and passed to the internal constructor, which
  /// builds the native image from it.
  /// </summary>
  private Image(StreamFile sf, bool ignore) : this((CDotNetStreamFile) sf) {
      this.sf = sf;
  }
  public Image(System.IO.Stream stream, Document document) : this(new StreamFile(stream), document, true) {
      /* Empty body */
  }
  private Image(StreamFile sf, Document document, bool ignore) : this((CDotNetStreamFile) sf, document) {
      this.sf = sf;
  }

  /// <summary>
  /// Ignores its argument; the native constructor has already run as that argument, and the factory
  /// returns its wrapper.
  /// </summary>
  internal static Image ConstructorRetrieve(IntPtr ignored) {
    Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return ret;
  }

  
  /// <summary>
  /// The copy shares rhs's native handle; no native image is duplicated.
  /// </summary>
  internal Image(Image rhs, Element.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  public Image(string fileName) : this(ConstructorRetrieve(PDFLPINVOKE.new_Image__SWIG_0(fileName)), default(Element.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Image(string fileName, Document document) : this(ConstructorRetrieve(PDFLPINVOKE.new_Image__SWIG_1(fileName, Document.getCPtr(document))), default(Element.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal Image(CDotNetStreamFile file) : this(ConstructorRetrieve(PDFLPINVOKE.new_Image__SWIG_2(CDotNetStreamFile.getCPtr(file))), default(Element.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal Image(CDotNetStreamFile file, Document document) : this(ConstructorRetrieve(PDFLPINVOKE.new_Image__SWIG_3(CDotNetStreamFile.getCPtr(file), Document.getCPtr(document))), default(Element.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal void InternalGetData(byte[] buffer, uint bufferSize, uint stride) {
    PDFLPINVOKE.Image_InternalGetData(swigCPtr, buffer, bufferSize, stride);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Fills buffer with converted pixels, up to bufferSize bytes, in the channel order chosen by
  /// isBGR. The SKBitmap getter is its caller here.
  /// </summary>
  internal void SKGetData(byte[] buffer, uint bufferSize, bool isBGR) {
    PDFLPINVOKE.Image_SKGetData(swigCPtr, buffer, bufferSize, isBGR);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Image ChangeResolution(int dpi) {
    PDFLPINVOKE.Image_ChangeResolution(swigCPtr, dpi);
    Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void Translate(double tx, double ty) {
    PDFLPINVOKE.Image_Translate(swigCPtr, tx, ty);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Rotate(double angle) {
    PDFLPINVOKE.Image_Rotate(swigCPtr, angle);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Save(string imagefilename, ImageType imageType, ImageSaveParams saveparams) {
    PDFLPINVOKE.Image_Save__SWIG_0(swigCPtr, imagefilename, (int)imageType, ImageSaveParams.getCPtr(saveparams));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Save(string imagefilename, ImageType imageType) {
    PDFLPINVOKE.Image_Save__SWIG_1(swigCPtr, imagefilename, (int)imageType);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal byte[] internalGetColorSpaceTable() {
    // The ByteVector owns the native result and is freed when using ends, after its bytes have
    // been copied.
    using (ByteVector vector = new ByteVector(PDFLPINVOKE.Image_internalGetColorSpaceTable(swigCPtr), true)) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      byte[] ret = new byte[vector.Count];
      // An empty table skips Marshal.Copy and returns a zero-length array, never null.
      if (vector.Count != 0)
        Marshal.Copy(vector.Base, ret, 0, vector.Count);
      return ret;
    }
  }

  internal uint internalGetNumColorSpaceComps() {
    uint ret = PDFLPINVOKE.Image_internalGetNumColorSpaceComps(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  internal uint internalGetColorSpaceHival() {
    uint ret = PDFLPINVOKE.Image_internalGetColorSpaceHival(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public Image Clone() {
    PDFLPINVOKE.Image_Clone__SWIG_0(swigCPtr);
    Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The flags enum is passed to native code as its int value.
  /// </summary>
  public Image Clone(ElementCloneFlags cloneFlags) {
    PDFLPINVOKE.Image_Clone__SWIG_1(swigCPtr, (int)cloneFlags);
    Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Returns a new Image from the factory; the enums go across as ints, and embed is passed through
  /// unchanged.
  /// </summary>
  public Image ColorConvert(Document document, ColorProfile prof, RenderIntent intent, bool embed) {
    PDFLPINVOKE.Image_ColorConvert(swigCPtr, Document.getCPtr(document), (int)prof, (int)intent, embed);
    Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Image_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public byte[] Data {
    get {
      // Each get copies all image bytes into a new managed array, so large images cost a full copy
      // per access.
      using (ByteVector vector = new ByteVector(PDFLPINVOKE.Image_Data_get(swigCPtr), true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        byte[] ret = new byte[vector.Count];
        if (vector.Count != 0)
          Marshal.Copy(vector.Base, ret, 0, vector.Count);
        return ret;
      }
    }
  }

  public System.Collections.Generic.IList<ImageData> LargeData {
    get {
      // A zero pointer gives null rather than an empty list, after the pending-error check.
      IntPtr cPtr = PDFLPINVOKE.Image_LargeData_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      // The owned vector is freed when using ends; only the managed List copy is returned.
      using (ImageDataVector vector = new ImageDataVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new System.Collections.Generic.List<ImageData>(vector);
      }
    } 
  }

  public int Width {
    get {
      int ret = PDFLPINVOKE.Image_Width_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int Height {
    get {
      int ret = PDFLPINVOKE.Image_Height_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int BitsPerComponent {
    get {
      int ret = PDFLPINVOKE.Image_BitsPerComponent_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int NumberComponents {
    get {
      int ret = PDFLPINVOKE.Image_NumberComponents_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string Intent {
    set {
      PDFLPINVOKE.Image_Intent_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.Image_Intent_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public GraphicState GraphicState {
    set {
      PDFLPINVOKE.Image_GraphicState_set(swigCPtr, Dalrifen.PDFL.GraphicState.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.Image_GraphicState_get(swigCPtr);
      GraphicState ret = (GraphicState)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public PDFStream Stream {
    get {
      PDFLPINVOKE.Image_Stream_get(swigCPtr);
      PDFStream ret = (PDFStream)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// Each get returns a wrapper fetched from the factory; the SKBitmap getter reads Name from it to
  /// pick the colour type.
  /// </summary>
  public ColorSpace ColorSpace {
    get {
      PDFLPINVOKE.Image_ColorSpace_get(swigCPtr);
      ColorSpace ret = (ColorSpace)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public CompressionCode Compression {
    set {
      PDFLPINVOKE.Image_Compression_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      int ret = PDFLPINVOKE.Image_Compression_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (CompressionCode)ret;
    } 
  }

  public Image SoftMask {
    set {
      // Uses this class's getCPtr, so assigning null sends a zero handle to the native setter.
      PDFLPINVOKE.Image_SoftMask_set(swigCPtr, getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.Image_SoftMask_get(swigCPtr);
      Image ret = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool IsImageMask {
    get {
      bool ret = PDFLPINVOKE.Image_IsImageMask_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public bool DidWarningsOccurDuringImport {
    get {
      bool ret = PDFLPINVOKE.Image_DidWarningsOccurDuringImport_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}
}
