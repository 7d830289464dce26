/*
 * Wraps a native web-to-PDF settings object behind a handle, forwarding each property read,
 * property write and setter method through PDFLPINVOKE and rethrowing any exception the native
 * side left pending after the call. Public constructors call a native new_ function,
 * ConstructorRetrieve takes the resulting managed instance from SWIGObjectFactory, and the
 * InternalConstruct constructor moves that instance's handle and ownership flag into the object
 * being built. Disposal, whether explicit or from the finalizer, deletes the native object only
 * while this wrapper owns it, then zeroes the handle. Custom viewport, page size and margin values
 * are read-only properties here and change only through the three Set methods.
 */
namespace Dalrifen.PDFL {
public partial class WebToPDFConvertParams : global::System.IDisposable {
  /// <summary>
  /// Zero handle means no native object, either never attached or already disposed. HandleRef keeps
  /// this wrapper reachable for the length of each P/Invoke call, so the finalizer cannot delete
  /// the native object while a call is still using it.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True only while this wrapper must delete the native object. It becomes false after disposal or
  /// after ownership moves to another wrapper through the InternalConstruct constructor.
  /// </summary>
  protected bool swigCMemOwn;
  /// <summary>
  /// Wraps an existing pointer; cMemoryOwn decides whether Dispose will delete it.
  /// </summary>
  internal WebToPDFConvertParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(WebToPDFConvertParams obj) {
    // Null maps to a zero handle, so native calls receive a null pointer instead of this line
    // dereferencing null.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Passes false, so DisposeChildren is skipped and only the native delete can run.
  /// </summary>
  ~WebToPDFConvertParams() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    // After explicit disposal the handle is already zero, so the finalizer would have nothing left
    // to do.
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    // Serializes explicit Dispose against other callers, so the zero-handle check and the delete
    // cannot interleave and the native object is deleted at most once.
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing) {
            // Runs before the delete, and only on the explicit path. DisposeChildren can throw a
            // pending native exception, which would leave the delete below unreached.
            DisposeChildren();
          }
          // Ownership is cleared before the delete call. If that call throws, a second Dispose
          // finds the flag false and skips the delete, reaching only the handle reset.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_WebToPDFConvertParams(swigCPtr);
        }
        // Runs for owned and non-owned handles alike. After this, member calls pass a null pointer
        // to the native side.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The argument is ignored; the native constructor call is made only so it can register the new
  /// object. The cast throws InvalidCastException if the factory returns a different type.
  /// </summary>
  internal static WebToPDFConvertParams ConstructorRetrieve(global::System.IntPtr ignored) {
    return (WebToPDFConvertParams)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Exists only to give the handle-moving constructor a signature distinct from the public copy
  /// constructor, which also takes a WebToPDFConvertParams.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves rhs's native pointer and ownership into this object. A null rhs yields an empty,
  /// non-owning wrapper.
  /// </summary>
  internal WebToPDFConvertParams(WebToPDFConvertParams rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      // rhs keeps its handle but no longer owns it, so disposing rhs will not delete the object
      // this instance now owns.
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// Order matters: native construction, then factory retrieval, then the handle move. The
  /// pending-exception check runs only after the base chain completes.
  /// </summary>
  public WebToPDFConvertParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_WebToPDFConvertParams__SWIG_0()), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// A null other is passed to the native copy function as a zero handle.
  /// </summary>
  public WebToPDFConvertParams(WebToPDFConvertParams other) : this(ConstructorRetrieve(PDFLPINVOKE.new_WebToPDFConvertParams__SWIG_1(WebToPDFConvertParams.getCPtr(other))), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  ///  Set custom viewport dimensions directly. 
  ///  Common values: 1920x1080 (desktop), 768x1024 (tablet), 375x812 (phone). 
  /// </summary>
  /// <param name="width">Viewport width in pixels</param>
  /// <param name="height">Viewport height in pixels</param>
  public void SetCustomViewport(int width, int height) {
    // Values are read back through CustomViewportWidth and CustomViewportHeight. No range check is
    // made on this side.
    PDFLPINVOKE.WebToPDFConvertParams_SetCustomViewport(swigCPtr, width, height);
    // Errors are recorded natively rather than thrown across the boundary, so every call is
    // followed by this check.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  ///  Set custom page size for output PDF. 
  ///  Standard sizes in points (1 inch = 72 points): 
  ///   Letter: 612 x 792 
  ///   A4: 595 x 842 
  ///   Legal: 612 x 1008 
  ///   Tabloid: 792 x 1224 
  ///
  ///  Example: 
  ///   SetCustomPageSize(612, 792); // US Letter 
  ///   SetCustomPageSize(595, 842); // A4 
  /// </summary>
  /// <param name="width_pts">Width in points (1/72 inch)</param>
  /// <param name="height_pts">Height in points (1/72 inch)</param>
  public void SetCustomPageSize(double width_pts, double height_pts) {
    // Both values are stored unchanged, including zero or negative ones, and are read back through
    // CustomPageWidth and CustomPageHeight.
    PDFLPINVOKE.WebToPDFConvertParams_SetCustomPageSize(swigCPtr, width_pts, height_pts);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  ///  Set page margins in points (1 inch = 72 points). 
  ///  Common values: 
  ///   - 1 inch margins: 72 points 
  ///   - 0.5 inch margins: 36 points 
  ///   - No margins: 0 
  ///
  ///  Example: 
  ///   SetMargins(72, 72, 72, 72); // 1-inch margins on all sides 
  ///   SetMargins(36, 36, 36, 36); // 0.5-inch margins 
  /// </summary>
  /// <param name="top">Top margin in points</param>
  /// <param name="right">Right margin in points</param>
  /// <param name="bottom">Bottom margin in points</param>
  /// <param name="left">Left margin in points</param>
  public void SetMargins(double top, double right, double bottom, double left) {
    // The argument order is clockwise from the top. The values are read back individually through
    // MarginTop, MarginRight, MarginBottom and MarginLeft.
    PDFLPINVOKE.WebToPDFConvertParams_SetMargins(swigCPtr, top, right, bottom, left);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    // Called only from Dispose(true), before the native delete.
    PDFLPINVOKE.WebToPDFConvertParams_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public WebViewportPreset ViewportSize {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_ViewportSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // The cast does not check the value, so an int with no matching WebViewportPreset member
      // comes back as an unnamed enum value.
      return (WebViewportPreset)ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_ViewportSize_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  /// <summary>
  /// Has no setter; it changes only through SetCustomViewport.
  /// </summary>
  public int CustomViewportWidth {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_CustomViewportWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public int CustomViewportHeight {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_CustomViewportHeight_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public WebPageSize PageSize {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_PageSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // Same unchecked int-to-enum cast as ViewportSize.
      return (WebPageSize)ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_PageSize_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  /// <summary>
  /// Has no setter; CustomPageWidth and CustomPageHeight change only through SetCustomPageSize.
  /// </summary>
  public double CustomPageWidth {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_CustomPageWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double CustomPageHeight {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_CustomPageHeight_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public WebPageOrientation PageOrientation {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_PageOrientation_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // The enum travels as an int in both directions, so any int the caller casts in is
      // forwarded.
      return (WebPageOrientation)ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_PageOrientation_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  /// <summary>
  /// The four margin getters have no setters; they change together through SetMargins.
  /// </summary>
  public double MarginTop {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_MarginTop_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double MarginRight {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_MarginRight_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double MarginBottom {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_MarginBottom_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public double MarginLeft {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_MarginLeft_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public WebImageCompression ImageCompression {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_ImageCompression_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // Same unchecked int-to-enum cast as ViewportSize.
      return (WebImageCompression)ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_ImageCompression_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public WebDownsamplingDPI DownsamplingDPI {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_DownsamplingDPI_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // Same unchecked int-to-enum cast as ViewportSize.
      return (WebDownsamplingDPI)ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_DownsamplingDPI_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  /// <summary>
  /// Boolean options from here on are forwarded as is, with no managed-side copy cached.
  /// </summary>
  public bool PrintBackground {
    get {
      bool ret = PDFLPINVOKE.WebToPDFConvertParams_PrintBackground_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_PrintBackground_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public bool PreferCSSPageSize {
    get {
      bool ret = PDFLPINVOKE.WebToPDFConvertParams_PreferCSSPageSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_PreferCSSPageSize_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public bool DisplayHeaderFooter {
    get {
      bool ret = PDFLPINVOKE.WebToPDFConvertParams_DisplayHeaderFooter_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_DisplayHeaderFooter_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public bool GenerateTaggedPDF {
    get {
      bool ret = PDFLPINVOKE.WebToPDFConvertParams_GenerateTaggedPDF_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_GenerateTaggedPDF_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public double Scale {
    get {
      double ret = PDFLPINVOKE.WebToPDFConvertParams_Scale_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      // No clamping happens here; any double, including zero or negative, reaches the native side.
      PDFLPINVOKE.WebToPDFConvertParams_Scale_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public bool EnableVerboseLogging {
    get {
      bool ret = PDFLPINVOKE.WebToPDFConvertParams_EnableVerboseLogging_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      PDFLPINVOKE.WebToPDFConvertParams_EnableVerboseLogging_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

  public int TimeoutSeconds {
    get {
      int ret = PDFLPINVOKE.WebToPDFConvertParams_TimeoutSeconds_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
    set {
      // Zero or negative timeouts are not rejected here.
      PDFLPINVOKE.WebToPDFConvertParams_TimeoutSeconds_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
  }

} // global::System.IDisposable
} // namespace Dalrifen.PDFL
