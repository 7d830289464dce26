namespace Dalrifen.PDFL
{

using System;
using System.Runtime.InteropServices;

/// <summary>
/// <para>The base class that provides the parameters for printing a document.</para>
/// 
/// <note><para>It is important to understand how PrintUserParams objects are used when calling
///  PDFL API calls that create <see cref="Dalrifen.PDFL.Document"/> objects. PrintUserParams objects are used
///  to create <see cref="Dalrifen.PDFL.Document"/> objects which will then be printed. It may be useful to
///  think of PrintUserParams as being like a cookie cutter that can be used to create any number of similar
///  cookies. PrintUserParams can be used to create any number of <see cref="Dalrifen.PDFL.Document"/> objects
///  instead of using the timing consuming API call: <format style="bold">PrepreForPrintInternal</format>.</para>
///
/// <para>The PrintUserParams class is derived from the <see cref="Dalrifen.PDFL.PrintParams"/> class. Like
///  the <see cref="Dalrifen.PDFL.PrintParams"/> class, instances of PrintUserParams aren't designed to
///  be completely thread-safe. Mixing instance and static method invocations might result in race
///  conditions. The PDF Library uses reference counting, and not all reference-counting operations
///  are thread-safe.</para></note>
///
/// <para>The PrintUserParams class includes an overload of the <format style="bold">PosePrintDialog</format>
///  method to allow for customization of the print process by your users. When combined with the methods
///  used to enumerate printers and set the default printer, you can determine which printer will
///  be used for the printing process.</para>
/// 
/// <para>On Windows and Mac platforms, the PDF Library provides callbacks for color selection and page setup
///  dialogs. See the section "Platform-Specific Printing Considerations" in the <guide>PDF Library Programming Guide</guide>.
///  for more information.</para>
/// 
/// <para>The base class <see cref="Dalrifen.PDFL.PrintParams"/> provides several members to select printing
///  options, such as to fit each document page within the printable area and to print invisible and
///  unprintable annotations. A class derived from <see cref="Dalrifen.PDFL.PrintParams"/> can be used to add this and
///  other options to suit your own printing requirements.</para>
/// 
/// <para>For more information, refer to "Printing" in the <guide>PDF Library Programming Guide</guide>.</para>
/// </summary>
public partial class PrintUserParams : global::System.IDisposable {

  /// <summary>
  /// Pointer to the native print parameters; it is zero after Dispose.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper is responsible for deleting the native object.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Internal constructor, used to define the underlying pointer object to be used by SWIG C in the PDFLib.cs file.  Clients will never use the second parameter.
  /// </summary>
  /// <param name="cPtr">Object reference for the underlying unmanaged SWIG C used internally in PDFLib.cs.</param>
  /// <param name="cMemoryOwn">If set to <c>true</c> c memory own.</param>
  internal PrintUserParams(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    // HandleRef with this keeps the wrapper reachable for the length of each native call that
    // takes swigCPtr.
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// Internal access to HandleRef object.
  /// </summary>
  /// <returns>A HandleRef object.</returns>
  /// <param name="obj">PrintUserParams wrapper object .</param>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(PrintUserParams obj) {
    // Null maps to a zero handle, so native calls receive a null pointer rather than this line
    // throwing.
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~PrintUserParams() {
    // The GC calls this with disposing false, so child objects are not released on this path; only
    // this object's native side is.
    Dispose(false);
  }

  /// <summary>
  /// Releases all resource used by the <see cref="Dalrifen.PDFL.PrintUserParams"/> object.
  /// </summary>
  /// <remarks>Call <see cref="Dispose ()"/> when you are finished using the <see cref="Dalrifen.PDFL.PrintUserParams"/>. The
  /// <see cref="Dispose ()"/> method leaves the <see cref="Dalrifen.PDFL.PrintUserParams"/> in
  /// an unusable state. After calling <see cref="Dispose ()"/>, you must release all references to the
  /// <see cref="Dalrifen.PDFL.PrintUserParams"/> so the garbage collector can reclaim the memory that
  /// the <see cref="Dalrifen.PDFL.PrintUserParams"/> was occupying.</remarks>
  public void Dispose() {
    Dispose(true);
    // The native object is already released, so the finalizer is suppressed to avoid a second,
    // empty pass.
    global::System.GC.SuppressFinalize(this);
  }

  /// <summary>
  /// Releases the underlying unmanaged object; child objects are released too when disposing is true.
  /// </summary>
  public virtual void Dispose(bool disposing) {
      // Serialises Dispose calls on this instance so the native delete happens at most once.
      lock(this) {
        if (swigCPtr.Handle != global::System.IntPtr.Zero) {
          if (swigCMemOwn) {
            if (disposing) {
              // Children are released first, while this object's native side still exists.
              DisposeChildren();
            }
            // Cleared before the delete so a second Dispose finds nothing to free.
            swigCMemOwn = false;
            PDFLPINVOKE.delete_PrintUserParams(swigCPtr);
          }
          // Zeroed even for non-owning wrappers so any later Dispose does nothing.
          swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
        }
      }
    }

  internal static PrintUserParams ConstructorRetrieve(global::System.IntPtr ignored) {
    // The argument is not used; the wrapper comes from the object factory. This is why the native
    // constructor is called inside the argument, so that it runs before this line.
    return (PrintUserParams) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// <para>Creates a new PrintUserParams instance.</para>
  /// 
  /// <para>See "Printing a Document" in the <guide>PDF Library Programming Guide</guide> for more
  ///  information.</para>
  /// </summary>
  public PrintUserParams() : this(ConstructorRetrieve(PDFLPINVOKE.new_PrintUserParams()), new PrintUserParams.InternalConstruct()) {
    // Native failures are queued as pending and surface here as managed exceptions. Every wrapper
    // call below follows the same pattern: call first, then check.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Used by the public constructor to move the handle and ownership from the factory-built wrapper
  /// into this one.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  internal PrintUserParams(PrintUserParams rhs, PrintUserParams.InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    // rhs keeps the pointer but not the ownership, so when it is disposed or finalized it only
    // zeroes its own handle.
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// <para>A PrintUserParams data member that specifies that all pages in a document represented
  ///  by a <see cref="Dalrifen.PDFL.Document"/> object should be printed.</para>
  ///
  /// <para>See the <format style="bold">PosePrintDialog</format>, <format style="bold">FirstPage</format>,
  ///  and <format style="bold">LastPage</format> methods for more information.</para>
  /// </summary>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.PosePrintDialog(Document)"/>
  /// <seealso cref="Dalrifen.PDFL.PrintParams.FirstPage(int)"/>
  /// <seealso cref="Dalrifen.PDFL.PrintParams.LastPage(int)"/>
  public const ushort UseMediaBox = 65535;

  /// <summary>
  /// <para>A PrintUserParams data member that specifies that only those pages in a document represented
  ///  by a <see cref="Dalrifen.PDFL.Document"/> object that fall within the CropBox should be printed.</para>
  ///
  /// <para>See the <format style="bold">PosePrintDialog</format>, <format style="bold">FirstPage</format>,
  ///  and <format style="bold">LastPage</format> methods for more information.</para>
  /// </summary>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.PosePrintDialog(Document)">PosePrintDialog</seealso>
  /// <seealso cref="Dalrifen.PDFL.PrintParams.FirstPage(int)">FirstPage</seealso>
  /// <seealso cref="Dalrifen.PDFL.PrintParams.LastPage(int)">LastPage</seealso>
  public const ushort UseCropBox = 65534;

  /// <summary>
  /// <para>Opens the default print dialog box specific to the platform that allows the user or program
  ///  to choose a printer and various printing options. The document should not be modified while the
  ///  dialog is up. Under the Windows platform, modifying the document will cause the PDF Library to
  ///  stop responding.</para>
  /// 
  /// <para>When the user has chosen a printer and options, it will set those values
  ///  inside of the PrintUserParams object. If successful, <format style="bold">PosePrintDialog</format> launches the print dialog
  ///  box and returns the results from the dialog.</para>
  /// 
  /// <para>On Windows and Mac platforms, the PDF Library provides callbacks for color selection and page setup
  ///  dialogs. See the section "Platform-Specific Printing Considerations" in the <guide>PDF Library Programming Guide</guide>.
  ///  for more information.</para>
  /// 
  /// <para>For more information, see "Printing" in the <guide>PDF Library Programming Guide</guide>.</para>
  /// </summary>
  /// <returns>If the user clicks the Print button in the print dialog box, true is returned; if the user clicks the Cancel button, false is returned.</returns>
  /// <param name="doc">The document to be printed.</param>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  /// <preliminary/>
  public bool PosePrintDialog(Document doc) {
    // A null doc is sent as a null pointer. The bool is whatever the native dialog reports, true
    // for Print and false for Cancel.
    bool ret = PDFLPINVOKE.PrintUserParams_PosePrintDialog(swigCPtr, Document.getCPtr(doc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// <para>Prepares a PrintUserParams object using the OS information specifying
  ///which device is the default printer.</para>
  /// 
  /// <para>For more information, see "Printing" in the <guide>PDF Library Programming Guide</guide>.</para>
  /// </summary>
  /// <param name="doc">The handle to a document that uses parameters from the PrintUserParams object</param>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  /// <preliminary/>
  public void UseDefaultPrinter(Document doc) {
    PDFLPINVOKE.PrintUserParams_UseDefaultPrinter(swigCPtr, Document.getCPtr(doc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
  /// <summary>
  /// <para>Sets the paper source that PDFL uses for the document. The paper source used is
  /// based on the user passed size by matching the given size with the previous tray size.</para>
  /// <param name="width">The Width of the paper source.</param>
  /// <param name="height">The Height of the paper source.</param>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  /// <preliminary/>
  /// </summary>
  public void ChoosePaperSourceBySize(double width,double height)
  {
    // Width and height pass through as doubles, unlike PaperWidth and PaperHeight, which hold
    // whole points in a ushort.
    PDFLPINVOKE.PrintUserParams_ChoosePaperSourceBySize(swigCPtr, width, height);
	if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal void UpdateDevModeAndNamesFromPrintDlgInternal(global::System.IntPtr hDevMode, global::System.IntPtr hDevNames) {
    // Both handles are passed through unchanged; this wrapper neither reads nor frees them.
    PDFLPINVOKE.PrintUserParams_UpdateDevModeAndNamesFromPrintDlgInternal(swigCPtr, hDevMode, hDevNames);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal void UpdateDevModeFromPrintUserParamsInternal() {
    PDFLPINVOKE.PrintUserParams_UpdateDevModeFromPrintUserParamsInternal(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  internal void UpdatePrintUserParamsFromDevModeInternal() {
    PDFLPINVOKE.PrintUserParams_UpdatePrintUserParamsFromDevModeInternal(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// <para>Lists the named paper sources available for the selected printer.</para>
  /// 
  /// <para>For more information, see "Printing" in the <guide>PDF Library Programming Guide</guide>.</para>
  /// </summary>
  /// <returns>A <see cref="global::System.Collections.Generic.List`1"/> of paper source names</returns>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  /// <preliminary/>
  public global::System.Collections.Generic.IList<string> EnumeratePaperSources() {
    // The vector is built with ownership true and freed by the using block, even when the pending
    // exception is thrown on the next line.
    using (global::Dalrifen.PDFL.StringVector ret = new global::Dalrifen.PDFL.StringVector(PDFLPINVOKE.PrintUserParams_EnumeratePaperSources(swigCPtr), true)) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // Names are copied into a managed List before the vector is freed, so the result does not
      // depend on native memory. An empty native list gives an empty List.
      return new global::System.Collections.Generic.List<string>(ret);
    }
  }

  /// <summary>
  /// <para>Looks up the numeric ID of a paper source based on its name. MapSourceForPrintPIstringtable)
  /// /// Format Code - Printer defined trays are specified by the following default numbers</para>
  /// 
  /// <list name="bulleted">
  /// <item><para>0 = Lower
  ///</para></item>
  /// <item><para> 1 = Middle</para></item>
  /// <item><para> 2 = Manual</para></item>
  /// <item><para> 3 = Envelope</para></item>
  /// <item><para> 4 = EnvelopeManual</para></item>
  /// <item><para> 5 = Automatic</para></item>
  /// </list>
  ///  
  ///  <note><para>The number specifying a particular tray may be different between one printer and another.</para></note>
  /// <para>For more information, see "Printing" in the <guide>PDF Library Programming Guide</guide>.</para>
  /// </summary>
  /// <param name="trayName">The name of the tray to look up.</param>
  /// <returns>The numeric tray ID, or -1 if there is no matching tray.</returns>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  /// <preliminary/>
  public int PaperSourceIdByName(string trayName) {
    // Test the result against -1 for "not found", never against zero, because tray IDs start at 0.
    int ret = PDFLPINVOKE.PrintUserParams_PaperSourceIdByName(swigCPtr, trayName);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.PrintUserParams_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// <para>This read only property returns the underlying <see cref="Dalrifen.PDFL.PrintParams"/> contained
  /// in this <see cref="Dalrifen.PDFL.PrintUserParams"/> object.</para>
  /// </summary>
  /// <value>The <see cref="Dalrifen.PDFL.PrintParams"/> property.</value>
  public PrintParams PrintParams {
    get {
      // This native getter returns nothing; its result is handed over through the object factory,
      // so the call must come before Retrieve.
      PDFLPINVOKE.PrintUserParams_PrintParams_get(swigCPtr);
      PrintParams ret = (PrintParams) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// A string to hold the name of the file to be printed.
  /// </summary>
  /// <value>A string value representing the name of the file to be printed.</value>
  public string InFileName {
    set {
      // The value goes straight to native code; this wrapper makes no check for null or empty
      // strings.
      PDFLPINVOKE.PrintUserParams_InFileName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_InFileName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>If an output file is specified, rather than sending printer data directly to a printer
  /// to be printed, it can be stored in a file. Use this property to set the name of the output
  /// file to which the document is to be stored. To specify the method of document output,
  /// set the <format style="bold">EmitToFile</format> and <format style="bold">EmitToPrinter</format> as appropriate.
  /// See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value>A string value representing the name of the file to be printed.</value>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.EmitToFile">EmitToFile</seealso>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.EmitToPrinter">EmitToPrinter</seealso>
  public string OutFileName {
    set {
      PDFLPINVOKE.PrintUserParams_OutFileName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_OutFileName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Name of printer to select (if more than one installed printer has this name,
  /// the behavior is unspecified). IGNORED by the PDFL API.</para>
  /// 
  /// <para><note>The PrintParams/PrintUserParams DeviceName property must not be confused with the PageView DeviceName property. The PrintView DeviceName
  ///  is a string, whereas the PrintParams/PrintUserParams DeviceName property is a <see cref="global::System.IntPtr"/> that is a PSZ pointer.</note></para>
  /// </summary>
  /// <value>Name of printer to select (if more than one installed printer has this name,
  /// the behavior is unspecified). IGNORED by the PDFL API.</value>
  public string DeviceName {
    set {
      // Stored natively even though the library ignores it, so the getter returns what was set.
      PDFLPINVOKE.PrintUserParams_DeviceName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_DeviceName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>The name of printer drivers to select. IGNORED by the PDFL API.</para>
  ///
  /// <para><note>The PrintParams/PrintUserParams DriverName property must not be confused with the PageView DriverName property. The PrintView DriverName
  ///  is a string, whereas the PrintParams/PrintUserParams DriverName property is a <see cref="global::System.IntPtr"/> that is a PSZ pointer.</note></para>
  /// </summary>
  /// <value>Name of printer drivers to select. IGNORED by the PDFL API.</value>
  public string DriverName {
    set {
      PDFLPINVOKE.PrintUserParams_DriverName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_DriverName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>The name of output port to send data. IGNORED by the PDFL API.</para>
  /// 
  /// <para><note>The PrintParams/PrintUserParams PortName property must not be confused with the PageView PortName property. The PrintView PortName
  ///  is a string, whereas the PrintParams/PrintUserParams PortName property is a <see cref="global::System.IntPtr"/> that is a PSZ pointer.</note></para>
  /// </summary>
  /// <value>The name of the output port to send data. IGNORED by the PDFL API.</value>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  public string PortName {
    set {
      PDFLPINVOKE.PrintUserParams_PortName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_PortName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }


  /// <summary>
  /// If an output file is specified, setting EmitToFile and EmitToPrinter both to true emits document to both the printer and the file. See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.
  /// </summary>
  /// <value><c>true</c> document printed to file; otherwise, <c>false</c>.</value>
  public bool EmitToFile {
    set {
      // This setter changes only EmitToFile; EmitToPrinter keeps its own value, so both can be on
      // at once.
      PDFLPINVOKE.PrintUserParams_EmitToFile_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      bool ret = PDFLPINVOKE.PrintUserParams_EmitToFile_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Sets or gets the property that determines whether print data is sent to
  /// a printer. If an output file is specified, setting EmitToFile and EmitToPrinter
  /// both to true emits the document to both the printer and to the file. See "Printing"
  /// in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value><c>true</c> print to printer; otherwise, <c>false</c>.</value>
  public bool EmitToPrinter {
    set {
      // Independent of EmitToFile; turning both off leaves no output target set on this object.
      PDFLPINVOKE.PrintUserParams_EmitToPrinter_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      bool ret = PDFLPINVOKE.PrintUserParams_EmitToPrinter_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  ///  If UseCustomPaperSize is true, these values specify the width and height of the page to print on, in points. The orientation of the paper is determined based on the orientation of the PDF Library page being printed. If either is 0, the page will not be resized. See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information. Or <format style="bold">PaperWidth</format>, and <format style="bold">PaperHeight</format> can be set to UseMediaBox or UseCropBox for automatic paper-sizing.
  /// </summary>
  /// <value>The paper width.</value>
  public ushort PaperWidth {
    set {
      // A ushort limits widths to 0 through 65535 points. 0 disables resizing, and 65535 and 65534
      // are UseMediaBox and UseCropBox, so 65533 is the largest literal size. For example, US
      // Letter is 8.5 × 72 = 612 wide.
      PDFLPINVOKE.PrintUserParams_PaperWidth_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      ushort ret = PDFLPINVOKE.PrintUserParams_PaperWidth_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>If UseCustomPaperSize is true, these values specify the width and height
  /// of the page to print on, in points. The orientation of the paper is based on
  /// the orientation of the PDF Library page being printed. If either is zero,
  /// the page will not be resized. See "Printing" in the <guide>PDF Library</guide> for more
  /// information. Or <format style="bold">PaperWidth</format>, and <format style="bold">PaperHeight</format> can
  /// be set to UseMediaBox or UseCropBox for automatic paper-sizing.</para>
  /// 
  /// </summary>
  /// <value>The paper height.</value>
  public ushort PaperHeight {
    set {
      // Uses the same range and sentinels as PaperWidth, for example 11 × 72 = 792 for Letter
      // height. Both apply only while UseCustomPaperSize is true.
      PDFLPINVOKE.PrintUserParams_PaperHeight_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      ushort ret = PDFLPINVOKE.PrintUserParams_PaperHeight_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Use a customized version of the command string to start the print program
  /// based on the platform in use.</para>
  ///
  /// <deprecated following="Windows:Mac"/><deprecated following="Windows:Windows"/>
  ///
  /// <note><para>This property does not apply to Mac or Windows platforms because printing
  ///  is not accomplished using executable programs.</para></note>
  /// </summary>
  /// <value>The print command.</value>
  public string Command {
    set {
      PDFLPINVOKE.PrintUserParams_Command_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.PrintUserParams_Command_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>An output only variable that can be checked after a printing process completes.
  /// If StartResult is not zero, there was an error starting the print program. Refer to errhand.h
  /// for more information.</para>
  /// 
  /// <deprecated following="Mac"/>
  /// <deprecated following="Windows"/>
  ///
  /// <note><para>This property does not apply to Mac or Windows platforms because printing
  /// is not accomplished using executable programs.</para></note>
  /// </summary>
  /// <value>Any non zero value indicates an error starting the print program.</value>
  public int StartResult {
    set {
      PDFLPINVOKE.PrintUserParams_StartResult_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_StartResult_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>The number of copies of each page to print. The maximum value is 65,535.</para>
  /// 
  /// <para>See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value>The N copies.</value>
  public int NCopies {
    set {
      // Sent as a plain int. This wrapper does not enforce the 65,535 maximum, so larger or
      // negative values reach native code unchanged.
      PDFLPINVOKE.PrintUserParams_NCopies_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_NCopies_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Range of pages to print. Range of pages is 1 through n.</para>
  /// </summary>
  /// <value>The start page.</value>
  public int StartPage {
    set {
      // Pages are 1-based: printing pages 1 through 3 of a 10-page document means StartPage 1 and
      // EndPage 3.
      PDFLPINVOKE.PrintUserParams_StartPage_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_StartPage_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }
  /// <summary>
  /// <para>Range of pages to print. Range of pages is 1 through n.</para>
  /// </summary>
  /// <value>The end page.</value>
  public int EndPage {
    set {
      // No check is made here that EndPage is at least StartPage or within the document.
      PDFLPINVOKE.PrintUserParams_EndPage_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_EndPage_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>If this occurs the page is not automatically resized to fit the printer paper.</para>
  /// 
  /// <para>See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value><c>true</c> if shrink to fit; otherwise, <c>false</c>.</value>
  public bool ShrinkToFit {
    set {
      PDFLPINVOKE.PrintUserParams_ShrinkToFit_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      bool ret = PDFLPINVOKE.PrintUserParams_ShrinkToFit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Set this property to <format style="bold">PrintAnnotsEnum.PrintNoAnnots</format>,
  /// <format style="bold">PrintAnnotsEnum.PrintVisibleButNotPrintableAnnots</format>,
  /// <format style="bold">PrintAnnotsEnum.PrintInvisibleAndPrintableAnnots</format>, or 
  /// <format style="bold">PrintAnnotsEnum.PrintAllAnnots</format>. Refer to PrintAnnotsEnum for a description of the
  /// meaning of each of these values.</para>
  /// 
  /// <para>See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value>Value of <see cref="Dalrifen.PDFL.PrintAnnotsEnum"/>.</value>
  public int PrintAnnots {
    set {
      // The property takes a plain int, so callers cast a PrintAnnotsEnum value; any int is
      // accepted here.
      PDFLPINVOKE.PrintUserParams_PrintAnnots_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_PrintAnnots_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Valid values are 2 or 3. Version 3 must be set to include advanced
  /// features, including DeviceColorSpaces and TrueColorImage. Set PsLevel to 2 to
  /// make the output backwards compatible with older printers.</para>
  ///
  /// <para>You may not control all aspects of the print settings, and may not be able to control the PostScript level. For instance, on Windows the printer's configuration may override the print settings and impact the PostScript code produced. See Printing a Document in the <guide>PDF Library Programming
  ///  Guide</guide> for information about how to configure print settings and override the printer's configuration to meet your requirements.</para>
  /// </summary>
  /// <value>PostScript level of the document.</value>
  public int PsLevel {
    set {
      // Only 2 and 3 are documented values; others pass through without a range check.
      PDFLPINVOKE.PrintUserParams_PsLevel_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_PsLevel_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Binary PostScript is allowed if BinaryOK is nonzero. Set BinaryOK to 0 to
  /// encode binary as ASCII.
  /// </summary>
  /// <value><c>true</c> if binary ok; otherwise, <c>false</c>.</value>
  public int BinaryOK {
    set {
      // The property is an int, not a bool, so any nonzero value, not just 1, allows binary
      // output.
      PDFLPINVOKE.PrintUserParams_BinaryOK_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_BinaryOK_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Has one of three possible values:</para>
  /// 
  /// <list type="bulleted">
  /// <item><para>1 = Emit the image data of images as they appear in the PDF.</para></item>
  /// <item><para>0 = Call <format style="bold">PHRegister()</format> and <format style="bold">PHSetScreen()</format>
  ///  to have PostScript emit halftones.</para></item>
  /// <item><para>2 = Call <format style="bold">PHRegister()</format> from a printer description file (PPD) to have
  ///  PostScript emit halftones.</para></item>
  /// </list>
  /// </summary>
  /// <value>Value of 1 = Emit the image data of images as they appear in the PDF, 0 = Call <format style="bold">PHRegister()</format> and <format style="bold">PHSetScreen()</format>
  ///  to have PostScript emit halftones,  2 = Call <format style="bold">PHRegister()</format> from a printer description file (PPD) to have
  ///  PostScript emit halftones.</value>
  public int EmitHalftones {
    set {
      // Only 0, 1 and 2 are documented; other values are not rejected here.
      PDFLPINVOKE.PrintUserParams_EmitHalftones_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_EmitHalftones_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// A reversed version of Postscript Type 3 fonts. Reversed versions are optional but probably faster to print
  /// </summary>
  /// <value>ON or OFF - 0 or 1.</value>
  public int Reverse {
    set {
      PDFLPINVOKE.PrintUserParams_Reverse_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_Reverse_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>If DoOPP is nonzero, a PostScript file is generated but it is not printed. An external
  /// program such as JobMaster can image N-up an Open Prepress Interface (OPI) file.</para>
  /// 
  /// 
  /// <deprecated preliminary="true" fix_in="Next Release">This property is deprecated. This member is reserved for
  /// future use and is not implemented.</deprecated>
  ///
  /// </summary>
  /// <value>When set, a PostScript file is generated but it is not printed. When unset, printing occurs as expected.</value>
  public int DoOPP {
    set {
      PDFLPINVOKE.PrintUserParams_DoOPP_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_DoOPP_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Used to control the behavior of the PDF Library printing Far East fonts.</para>
  /// 
  /// <para>See FarEastFont.</para>
  /// </summary>
  /// <value>The far east font option.</value>
  /// <exception cref="Dalrifen.PDFL.PDFException">Thrown when a PDF Library exception has occurred.</exception>
  public FarEastFont FarEastFontOpt {
    set {
      // The enum crosses to native code as its underlying int value.
      PDFLPINVOKE.PrintUserParams_FarEastFontOpt_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_FarEastFontOpt_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      // C# enum casts are unchecked, so a native value with no FarEastFont member comes back
      // without error.
      return (FarEastFont)ret;
    }
  }

  /// <summary>
  ///  Can have the following values: TransparencyQualityMin, TransparencyQualityPartial, TransparencyQualityMostly, TransparencyQualityComplete. Refer to Diagnostic for a description of what each
  /// value means.
  /// </summary>
  /// <value>Value of <see cref="Dalrifen.PDFL.TransparencyQualityOverride"/>.</value>
  public int TransQuality {
    set {
      // This takes an int rather than TransparencyQualityOverride, so callers cast the enum
      // themselves.
      PDFLPINVOKE.PrintUserParams_TransQuality_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_TransQuality_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>Requires PS to be generated by the PDF Library.</para>
  /// 
  /// <para>If true, multiple copies of the document are collated. Otherwise document copies are
  ///  collated by each page number. See "Printing" in the <guide>PDF Library Programming Guide</guide>
  ///  for more information.</para>
  /// </summary>
  /// <value>If true, Multiple copies of the document are collated. Otherwise document copies are collated by each page number.</value>
  public bool Collate {
    set {
      PDFLPINVOKE.PrintUserParams_Collate_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      bool ret = PDFLPINVOKE.PrintUserParams_Collate_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>The name of the paper source that is returned from SetPaperSource.</para>
  /// 
  /// <para>See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value>Id of printer paper source or 0 if no paper source will be used.</value>
  /// <exception cref="Dalrifen.PDFL.Exception">Thrown when a PDF Library exception has occurred.</exception>
  public int PaperSource {
    set {
      // The value is not checked against the trays that EnumeratePaperSources or
      // PaperSourceIdByName report.
      PDFLPINVOKE.PrintUserParams_PaperSource_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      int ret = PDFLPINVOKE.PrintUserParams_PaperSource_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// <para>If true, the paper size specified by <format style="bold">PaperWidth</format> and <format style="bold">PaperHeight</format> will be used to determine the size of paper to be printed. If false, those values are ignored completely.</para>
  /// 
  /// <para>See "Printing" in the <guide>PDF Library Programming Guide</guide> for more information.</para>
  /// </summary>
  /// <value>true, size of the paper will be specified by PaperWidth and PaperHeight will be used to determine the size of paper to be printed. PaperWidth and PaperHeight values will be ignored if false.</value>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.PaperWidth">PaperWidth</seealso>
  /// <seealso cref="Dalrifen.PDFL.PrintUserParams.PaperHeight">PaperHeight</seealso>
  public bool UseCustomPaperSize {
    set {
      // Only the flag changes here; PaperWidth and PaperHeight keep whatever values were set
      // before.
      PDFLPINVOKE.PrintUserParams_UseCustomPaperSize_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      bool ret = PDFLPINVOKE.PrintUserParams_UseCustomPaperSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }
}
}
