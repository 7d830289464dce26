/*
 * Wraps a native Page. Each property and method forwards swigCPtr to a PDFLPINVOKE entry point.
 * Object results such as Content, CropBox, annotations and the rendered image come back through
 * SWIGObjectFactory. Every call is followed by the pending-exception check. GetBitmap chains a
 * native render, SkiaSharp PNG encoding and a System.Drawing decode. Pages have no public
 * constructor, and a wrapper deletes its native page only while it owns it.
 */
namespace Dalrifen.PDFL {

public class Page : global::System.IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal Page(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Page obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~Page() {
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
          PDFLPINVOKE.delete_Page(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  internal static Page ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Page)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal Page(Page rhs, InternalConstruct signifier) {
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

  public Content Content {
    get {
      // The native call's return value is unused, and the Content wrapper is taken from
      // SWIGObjectFactory.
      PDFLPINVOKE.Page_Content_get(swigCPtr);
      Content ret = (Content)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public void UpdateContent() {
    PDFLPINVOKE.Page_UpdateContent(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Rect CropBox {
    get {
      PDFLPINVOKE.Page_CropBox_get(swigCPtr);
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public int NumAnnotations {
    get {
      // Counted natively on each access.
      int ret = PDFLPINVOKE.Page_NumAnnotations_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The index is not validated here, so an out-of-range value is handled natively and surfaces
  /// through the pending-exception check.
  /// </summary>
  public Annotation GetAnnotation(int arg0) {
    PDFLPINVOKE.Page_GetAnnotation(swigCPtr, arg0);
    Annotation ret = (Annotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The page is drawn natively into an Image; its pixels come over as an SKBitmap and reach the
  /// caller as a System.Drawing bitmap through a PNG copy in memory.
  /// </summary>
  public System.Drawing.Bitmap GetBitmap(Rect exactRect, PageImageParams pageImageParams) {
    // Both arguments go through getCPtr, so a null rect or params reaches the native call as a
    // zero handle.
    PDFLPINVOKE.Page_GetImage(swigCPtr, Rect.getCPtr(exactRect), PageImageParams.getCPtr(pageImageParams));
    Image image = (Image)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    // The nested usings dispose the SKData, then the SKBitmap, then the Image when the method
    // returns.
    using (image)
    using (SkiaSharp.SKBitmap skBitmap = image.SKBitmap)
    using (SkiaSharp.SKData png = skBitmap.Encode(SkiaSharp.SKEncodedImageFormat.Png, 100)) {
      // ToArray copies the encoded bytes into a managed array, so the Bitmap does not depend on
      // the SKData disposed on return. The MemoryStream is left open because a System.Drawing
      // Bitmap needs its source stream for its whole lifetime.
      return new System.Drawing.Bitmap(new global::System.IO.MemoryStream(png.ToArray()));
    }
  }

}

}
