/*
 * Wraps a native PDF document behind a managed Document class. Most members pass the handle in
 * swigCPtr to a PDFLPINVOKE entry point, then check SWIGPendingException and rethrow any error the
 * native side left pending. Native calls that produce wrapper objects return nothing themselves;
 * the wrapper is read back from SWIGObjectFactory right after the call. Constructors use the same
 * route through ConstructorRetrieve and a handle-transferring constructor. Native vectors are
 * copied into managed lists and released, and swigCMemOwn decides whether Dispose or the finalizer
 * deletes the native document, which a wrapper does no more than once.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using SkiaSharp;

public partial class Document : IDisposable {
  /// <summary>
  /// Native document pointer for this wrapper. HandleRef keeps the wrapper reachable until a
  /// P/Invoke call that uses it returns. It becomes a zero handle once Dispose has run, and getCPtr
  /// hands it to calls that take a Document argument.
  /// </summary>
  private HandleRef swigCPtr;
  /// <summary>
  /// True while this wrapper is responsible for deleting the native document. Dispose clears it
  /// just before the delete, and the InternalConstruct constructor clears it on the source wrapper
  /// when ownership moves to the new one.
  /// </summary>
  protected bool swigCMemOwn;
  /// <summary>
  /// Set only by the two private stream constructors, so the StreamFile built from a caller's
  /// Stream stays referenced for as long as the Document is. It stays null for every other
  /// constructor.
  /// </summary>
  private StreamFile sf;

  /// <summary>
  /// Negative sentinel values for int page arguments; being negative, none of the three can be
  /// mistaken for a non-negative page number.
  /// </summary>
  public const int BeforeFirstPage = -1;
  public const int LastPage = -2;
  public const int AllPages = -3;

  /// <summary>
  /// Wraps an existing native pointer as is, and cMemoryOwn alone decides whether Dispose will
  /// delete it. The public constructors shown here don't use it; they go through
  /// ConstructorRetrieve and the InternalConstruct overload instead.
  /// </summary>
  internal Document(IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null Document maps to a zero handle, so a null doc2 in InsertPages or ReplacePages reaches
  /// the native call as IntPtr.Zero rather than failing here with a NullReferenceException.
  /// </summary>
  internal static HandleRef getCPtr(Document obj) {
    return (obj == null) ? new HandleRef(null, IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Runs only when Dispose() was never called, because Dispose() suppresses finalization. It
  /// passes false, so the native DisposeChildren call is skipped on this path.
  /// </summary>
  ~Document() {
    Dispose(false);
  }

  public void Dispose() {
    // The native release comes first and the finalizer is suppressed only afterwards. If
    // Dispose(true) throws, the finalizer stays registered.
    Dispose(true);
    GC.SuppressFinalize(this);
  }

  /// <summary>
  /// The lock on the wrapper serialises concurrent Dispose calls around the handle check. There are
  /// three outcomes: a zero handle does nothing; a non-owning wrapper only clears its handle; an
  /// owning wrapper disposes children (explicit Dispose only), drops ownership, deletes the native
  /// document and clears the handle. A repeated call finds the zero handle and returns at once.
  /// </summary>
  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != IntPtr.Zero) {
        if (swigCMemOwn) {
          if ( disposing ) {
            // Child cleanup is a native call, so it runs only on the explicit Dispose path and
            // never from the finalizer.
            DisposeChildren();
          }

          // Ownership is cleared before the delete so that no later path through this method can
          // reach the delete for the same handle again.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Document(swigCPtr);
        }
        // Cleared even for non-owning wrappers, so after Dispose every member passes a zero handle
        // to native code instead of a pointer to a document that may be gone.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// Wraps the caller's stream in a new StreamFile and hands it to the private overload. The
  /// trailing bool only gives that overload a distinct signature; its value is ignored.
  /// </summary>
  public Document(System.IO.Stream stream) : this(new StreamFile(stream), true) { }

  /// <summary>
  /// this(sf) resolves to the stream-file constructor, which opens the native document. The
  /// StreamFile is recorded in sf only after that succeeds, so a failed open throws before the
  /// field is set.
  /// </summary>
  private Document(StreamFile sf, bool ignore) : this(sf) {
    this.sf = sf;
  }

  /// <summary>
  /// Same route as the one-argument stream constructor, adding a password, the permissions to
  /// request and whether to repair on open. The extra true only selects the private overload.
  /// </summary>
  public Document(System.IO.Stream stream, string password, PermissionRequestOperation perms, bool doRepair)
      : this(new StreamFile(stream), password, perms, doRepair, true) { }

  /// <summary>
  /// Chains to the internal stream-file constructor that takes the password, permissions and repair
  /// flag, then keeps the StreamFile in sf as the one-argument variant does.
  /// </summary>
  private Document(StreamFile sf, string password, PermissionRequestOperation perms, bool doRepair, bool ignore) :
      this(sf, password, perms, doRepair) {
    this.sf = sf;
  }

  /**
   * Save as a file.
   * @param flags {@link SaveFlags} to use.
   * @param stream The {@link Stream} to save to.
   */
  public void Save(SaveFlags flags, System.IO.Stream stream) {
    // Supplies null for both the progress monitor and the cancel callback, then takes the Stream
    // overload below.
    Save(flags, stream, null, null);
  }

  /**
   * Save as a file.
   * @param flags {@link SaveFlags} to use.
   * @param stream The {@link Stream} to save to.
   * @param progressMonitor {@link ProgressMonitor} callback.
   * @param cancelProc ui.{@link CancelProc} callback.
   */
  public void Save(SaveFlags flags, System.IO.Stream stream, ProgressMonitor progressMonitor, CancelProc cancelProc) {
    // Builds a fresh StreamFile for each save and passes it to the internal stream-file Save
    // overload. Unlike the constructors, it is not kept in sf, so the local variable is its only
    // reference in this code for the duration of the call.
    StreamFile cosStream = new StreamFile(stream);
    Save(flags, cosStream, progressMonitor, cancelProc);
  }

  /**
   * Converts <{@code this}> to PDF/A conformance level according to given type and parameters.
   * @param type {@link PDFAConvertType} conversion target.
   * @param parms {@link PDFAConvertParams} conversion parameters.
   * @return {@link PDFAConvertResult} the object representing the converted document and the native save flags
   * associated with it;
   */
  public PDFAConvertResult CloneAsPDFADocument(PDFAConvertType type, PDFAConvertParams parms) {
    // The clone is made first and the save flags are then read from the clone, not from this
    // document, so the result pairs the converted document with its own flags. If cloning leaves a
    // native exception pending, it is thrown before the flags are queried.
    Document clonedDocument = CloneAsPDFADocumentInternal(type, parms);
    return new PDFAConvertResult(clonedDocument, clonedDocument.RetrieveCloneAsPDFADocumentSaveFlags());
  }

  /**
   * Converts <{@code this}> to PDF/X conformance level according to given type and parameters.
   * @param type {@link PDFXConvertType} conversion target.
   * @param parms {@link PDFXConvertParams} conversion parameters.
   * @return {@link PDFXConvertResult} the object representing the converted document and the native save flags
   * associated with it;
   */
  public PDFXConvertResult CloneAsPDFXDocument(PDFXConvertType type, PDFXConvertParams parms) {
    // Same sequence as CloneAsPDFADocument, with the PDF/X internal clone and the PDF/X save-flag
    // query on the cloned document.
    Document clonedDocument = CloneAsPDFXDocumentInternal(type, parms);
    return new PDFXConvertResult(clonedDocument, clonedDocument.RetrieveCloneAsPDFXDocumentSaveFlags());
  }

  /// <summary>
  /// The native constructor call is evaluated as the argument before this runs, and its returned
  /// pointer is ignored. The new wrapper is taken from SWIGObjectFactory instead, then passed on to
  /// the InternalConstruct constructor.
  /// </summary>
  internal static Document ConstructorRetrieve(IntPtr ignored) {
    return (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Single-valued marker that only selects the handle-transferring constructor overload. The
  /// constructors pass default(InternalConstruct), which is Signifier, and the value is never read.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Moves rhs's native handle and ownership into this new wrapper. rhs keeps its handle but no
  /// longer owns it, so when rhs is later finalized it only clears its handle and does not delete
  /// the document this wrapper now holds. For example, an owning rhs yields this.swigCMemOwn ==
  /// true and rhs.swigCMemOwn == false.
  /// </summary>
  internal Document(Document rhs, InternalConstruct signifier) {
    if (rhs == null) {
      // No object came back from the factory: this wrapper gets a zero handle and no ownership.
      // The calling constructor's pending-exception check then decides whether an error is thrown.
      swigCPtr = new HandleRef(null, IntPtr.Zero);
      swigCMemOwn = false;
      return;
    }
    // The HandleRef is rebuilt around this wrapper rather than reusing rhs's, so P/Invoke calls
    // keep the new wrapper, not rhs, reachable.
    swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// Creates an empty native document. The native call and the handle transfer both happen in the
  /// chained constructor arguments, so this body only checks for a pending native error afterwards.
  /// </summary>
  public Document() : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_0()), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Opens the named file through the native constructor; any open failure surfaces from the
  /// pending-exception check in the body.
  /// </summary>
  public Document(string fileName) : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_1(fileName)), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Opens the named file with a password and requested permissions, casting the
  /// PermissionRequestOperation enum to int for the native call; doRepair is forwarded as is.
  /// </summary>
  public Document(string fileName, string password, PermissionRequestOperation perms, bool doRepair)
      : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_2(fileName, password, (int)perms, doRepair)), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Builds the document from an XPS file using the given conversion parameters, passed by their
  /// native handle.
  /// </summary>
  public Document(string XPSFilename, XPSConvertParams ConversionParams)
      : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_3(XPSFilename, XPSConvertParams.getCPtr(ConversionParams))), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Internal entry point for the stream constructors above; the stream file is passed to native
  /// code by its handle.
  /// </summary>
  internal Document(CDotNetStreamFile file)
      : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_4(CDotNetStreamFile.getCPtr(file))), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Password-bearing variant of the stream-file constructor used by the private five-argument
  /// stream constructor.
  /// </summary>
  internal Document(CDotNetStreamFile file, string password, PermissionRequestOperation perms, bool doRepair)
      : this(ConstructorRetrieve(PDFLPINVOKE.new_Document__SWIG_5(CDotNetStreamFile.getCPtr(file), password, (int)perms, doRepair)), default(InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Saves to newPath, with the SaveFlags enum cast to int for the native call.
  /// </summary>
  public void Save(SaveFlags saveFlags, string newPath) {
    PDFLPINVOKE.Document_Save__SWIG_0(swigCPtr, (int)saveFlags, newPath);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same save with progress and cancel callbacks, each passed to native code by its handle.
  /// </summary>
  public void Save(SaveFlags saveFlags, string newPath, ProgressMonitor progressMonitor, CancelProc cancelProc) {
    PDFLPINVOKE.Document_Save__SWIG_1(swigCPtr, (int)saveFlags, newPath, ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Saves without a path argument; the destination is chosen natively.
  /// </summary>
  public void Save(SaveFlags saveFlags) {
    PDFLPINVOKE.Document_Save__SWIG_2(swigCPtr, (int)saveFlags);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Path-less save with progress and cancel callbacks.
  /// </summary>
  public void Save(SaveFlags saveFlags, ProgressMonitor progressMonitor, CancelProc cancelProc) {
    PDFLPINVOKE.Document_Save__SWIG_3(swigCPtr, (int)saveFlags, ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Reached from the public Stream save overload with a freshly built StreamFile as dest.
  /// </summary>
  internal void Save(SaveFlags saveFlags, CDotNetStreamFile dest, ProgressMonitor progressMonitor, CancelProc cancelProc) {
    PDFLPINVOKE.Document_Save__SWIG_4(swigCPtr, (int)saveFlags, CDotNetStreamFile.getCPtr(dest), ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Stream-file save without callbacks; it is not reached from the public Stream overloads shown
  /// here, which both route to the four-argument internal overload.
  /// </summary>
  internal void Save(SaveFlags saveFlags, CDotNetStreamFile dest) {
    PDFLPINVOKE.Document_Save__SWIG_5(swigCPtr, (int)saveFlags, CDotNetStreamFile.getCPtr(dest));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Applies security with the given permission flags and passwords; the flags enum is cast to int.
  /// The longer overloads add an encryption type and a metadata-encryption switch.
  /// </summary>
  public void Secure(PermissionFlags permissions, string ownerPassword, string userPassword) {
    PDFLPINVOKE.Document_Secure__SWIG_0(swigCPtr, (int)permissions, ownerPassword, userPassword);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Secure(PermissionFlags permissions, string ownerPassword, string userPassword, EncryptionType encryptionType) {
    PDFLPINVOKE.Document_Secure__SWIG_1(swigCPtr, (int)permissions, ownerPassword, userPassword, (int)encryptionType);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Secure(PermissionFlags permissions, string ownerPassword, string userPassword, EncryptionType encryptionType, bool encryptMetadata) {
    PDFLPINVOKE.Document_Secure__SWIG_2(swigCPtr, (int)permissions, ownerPassword, userPassword, (int)encryptionType, encryptMetadata);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Native call that reverses Secure on this document; the managed wrapper holds no security state
  /// of its own.
  /// </summary>
  public void Unsecure() {
    PDFLPINVOKE.Document_Unsecure(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Returns the native answer for the requested operation with a password. A pending native error
  /// is thrown in place of the result.
  /// </summary>
  public bool PermRequest(string password, PermissionRequestOperation perms) {
    bool ret = PDFLPINVOKE.Document_PermRequest__SWIG_0(swigCPtr, password, (int)perms);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Permission query without a password.
  /// </summary>
  public bool PermRequest(PermissionRequestOperation requestedperm) {
    bool ret = PDFLPINVOKE.Document_PermRequest__SWIG_1(swigCPtr, (int)requestedperm);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Native close only: it leaves swigCPtr and swigCMemOwn untouched, so a later Dispose still
  /// performs its own delete on the same handle.
  /// </summary>
  public void Close() {
    PDFLPINVOKE.Document_Close(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Embeds fonts with native defaults; the overloads below add flags and callbacks.
  /// </summary>
  public void EmbedFonts() {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void EmbedFonts(EmbedFlags flags) {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_1(swigCPtr, (int)flags);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Flags are cast to int; the progress, cancel and report callbacks are passed by handle.
  /// </summary>
  public void EmbedFonts(EmbedFlags flags, ProgressMonitor progressMonitor, CancelProc cancelProc, ReportProc reportProc) {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_2(swigCPtr, (int)flags, ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc), ReportProc.getCPtr(reportProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Builds a native FontVector from the given list. The cast from IList&lt;Font&gt; to
  /// ICollection&lt;Font&gt; cannot fail for a list, because IList&lt;T&gt; extends
  /// ICollection&lt;T&gt;.
  /// </summary>
  public void EmbedFonts(IList<Font> fonts) {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_3(swigCPtr, FontVector.getCPtr(new FontVector((ICollection<Font>)fonts)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// List-based variant with EmbedFlags cast to int.
  /// </summary>
  public void EmbedFonts(IList<Font> fonts, EmbedFlags flags) {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_4(swigCPtr, FontVector.getCPtr(new FontVector((ICollection<Font>)fonts)), (int)flags);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Fullest EmbedFonts variant: list, flags and all three callbacks.
  /// </summary>
  public void EmbedFonts(IList<Font> fonts, EmbedFlags flags, ProgressMonitor progressMonitor, CancelProc cancelProc, ReportProc reportProc) {
    PDFLPINVOKE.Document_EmbedFonts__SWIG_5(swigCPtr, FontVector.getCPtr(new FontVector((ICollection<Font>)fonts)), (int)flags, ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc), ReportProc.getCPtr(reportProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Native call with no arguments beyond the document handle.
  /// </summary>
  public void EmbedOCRFonts() {
    PDFLPINVOKE.Document_EmbedOCRFonts(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Prints with the given user parameters; later overloads add cancel and progress callbacks.
  /// </summary>
  public void Print(PrintUserParams userParams) {
    PDFLPINVOKE.Document_Print__SWIG_0(swigCPtr, PrintUserParams.getCPtr(userParams));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Print(PrintUserParams userParams, PrintCancelProc printCancelProc) {
    PDFLPINVOKE.Document_Print__SWIG_1(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void Print(PrintUserParams userParams, PrintCancelProc printCancelProc, PrintProgressProc printProgressProc) {
    PDFLPINVOKE.Document_Print__SWIG_2(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc), PrintProgressProc.getCPtr(printProgressProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Print-to-file overloads take the output path as their last argument, after any callbacks.
  /// </summary>
  public void PrintToFile(PrintUserParams userParams, string path) {
    PDFLPINVOKE.Document_PrintToFile__SWIG_0(swigCPtr, PrintUserParams.getCPtr(userParams), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void PrintToFile(PrintUserParams userParams, PrintCancelProc printCancelProc, string path) {
    PDFLPINVOKE.Document_PrintToFile__SWIG_1(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void PrintToFile(PrintUserParams userParams, PrintCancelProc printCancelProc, PrintProgressProc printProgressProc, string path) {
    PDFLPINVOKE.Document_PrintToFile__SWIG_2(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc), PrintProgressProc.getCPtr(printProgressProc), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same argument layout as PrintToFile, with the path last.
  /// </summary>
  public void ExportAsPostScript(PrintUserParams userParams, string path) {
    PDFLPINVOKE.Document_ExportAsPostScript__SWIG_0(swigCPtr, PrintUserParams.getCPtr(userParams), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void ExportAsPostScript(PrintUserParams userParams, PrintCancelProc printCancelProc, string path) {
    PDFLPINVOKE.Document_ExportAsPostScript__SWIG_1(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void ExportAsPostScript(PrintUserParams userParams, PrintCancelProc printCancelProc, PrintProgressProc printProgressProc, string path) {
    PDFLPINVOKE.Document_ExportAsPostScript__SWIG_2(swigCPtr, PrintUserParams.getCPtr(userParams), PrintCancelProc.getCPtr(printCancelProc), PrintProgressProc.getCPtr(printProgressProc), path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native call returns nothing; the Page wrapper is read from SWIGObjectFactory straight
  /// after it and before the pending-exception check, so on failure the retrieved value is dropped
  /// by the throw.
  /// </summary>
  public Page GetPage(int pageNumber) {
    PDFLPINVOKE.Document_GetPage(swigCPtr, pageNumber);
    Page ret = (Page)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Inserts a new page after afterPageNum with the given media box, then retrieves its wrapper
  /// from the factory as GetPage does.
  /// </summary>
  public Page CreatePage(int afterPageNum, Rect mediaBox) {
    PDFLPINVOKE.Document_CreatePage(swigCPtr, afterPageNum, Rect.getCPtr(mediaBox));
    Page ret = (Page)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The destination comes first and the page being moved second, the reverse of the order a reader
  /// might expect.
  /// </summary>
  public void MovePage(int moveToAfterThisPage, int pageToMove) {
    PDFLPINVOKE.Document_MovePage(swigCPtr, moveToAfterThisPage, pageToMove);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// doc2 goes through getCPtr, so a null source document reaches native code as a zero handle;
  /// insertFlags is cast to int.
  /// </summary>
  public void InsertPages(int mergeAfterThisPage, Document doc2, int startPage, int numPages, PageInsertFlags insertFlags) {
    PDFLPINVOKE.Document_InsertPages__SWIG_0(swigCPtr, mergeAfterThisPage, getCPtr(doc2), startPage, numPages, (int)insertFlags);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same insertion with progress and cancel callbacks.
  /// </summary>
  public void InsertPages(int mergeAfterThisPage, Document doc2, int startPage, int numPages, PageInsertFlags insertFlags, ProgressMonitor progressMonitor, CancelProc cancelProc) {
    PDFLPINVOKE.Document_InsertPages__SWIG_1(swigCPtr, mergeAfterThisPage, getCPtr(doc2), startPage, numPages, (int)insertFlags, ProgressMonitor.getCPtr(progressMonitor), CancelProc.getCPtr(cancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Replaces numPages pages starting at startPage with pages from doc2 starting at startPageDoc2;
  /// mergeTextAnnots is forwarded as a bool.
  /// </summary>
  public void ReplacePages(int startPage, Document doc2, int startPageDoc2, int numPages, bool mergeTextAnnots) {
    PDFLPINVOKE.Document_ReplacePages(swigCPtr, startPage, getCPtr(doc2), startPageDoc2, numPages, mergeTextAnnots);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Both page bounds are forwarded unchanged; the three-argument overload adds delete flags cast
  /// to int.
  /// </summary>
  public void DeletePages(int firstPage, int lastPage) {
    PDFLPINVOKE.Document_DeletePages__SWIG_0(swigCPtr, firstPage, lastPage);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void DeletePages(int firstPage, int lastPage, PageDeleteFlags deleteFlags) {
    PDFLPINVOKE.Document_DeletePages__SWIG_1(swigCPtr, firstPage, lastPage, (int)deleteFlags);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Native call with only the document handle.
  /// </summary>
  public void RemoveDuplicateOCG() {
    PDFLPINVOKE.Document_RemoveDuplicateOCG(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The group is passed by its native handle.
  /// </summary>
  public void RemoveOCG(OptionalContentGroup ocg) {
    PDFLPINVOKE.Document_RemoveOCG(swigCPtr, OptionalContentGroup.getCPtr(ocg));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native vector is wrapped with ownership, copied into a new managed List and disposed when
  /// the using block ends. The pending check sits inside the block, so the vector is released even
  /// when it throws.
  /// </summary>
  public IList<Font> GetFonts(int firstPage, int lastPage) {
    using (FontVector fonts = new FontVector(PDFLPINVOKE.Document_GetFonts(swigCPtr, firstPage, lastPage), true)) {
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return new List<Font>((IEnumerable<Font>)fonts);
    }
  }

  /// <summary>
  /// Label lookup by page index; the reverse mapping is FindPageNumForLabel.
  /// </summary>
  public string FindLabelForPageNum(int pageIndex) {
    string ret = PDFLPINVOKE.Document_FindLabelForPageNum(swigCPtr, pageIndex);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Returns the native page number for the label.
  /// </summary>
  public int FindPageNumForLabel(string label) {
    int ret = PDFLPINVOKE.Document_FindPageNumForLabel(swigCPtr, label);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Watermarks using a Page as the mark source; the other overload takes text parameters instead.
  /// </summary>
  public void Watermark(Page page, WatermarkParams watermarkParams) {
    PDFLPINVOKE.Document_Watermark__SWIG_0(swigCPtr, Page.getCPtr(page), WatermarkParams.getCPtr(watermarkParams));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Text-based watermark; both parameter objects are passed by native handle.
  /// </summary>
  public void Watermark(WatermarkTextParams watermarkTextParams, WatermarkParams watermarkParams) {
    PDFLPINVOKE.Document_Watermark__SWIG_1(swigCPtr, WatermarkTextParams.getCPtr(watermarkTextParams), WatermarkParams.getCPtr(watermarkParams));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Writes an entry by name in the document info; GetInfo reads it back by the same name.
  /// </summary>
  public void SetInfo(string infoname, string infovalue) {
    PDFLPINVOKE.Document_SetInfo(swigCPtr, infoname, infovalue);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Reads a document info entry by name.
  /// </summary>
  public string GetInfo(string infoname) {
    string ret = PDFLPINVOKE.Document_GetInfo(swigCPtr, infoname);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The object is read back through SWIGObjectFactory, as in GetPage.
  /// </summary>
  public PDFObject FindPDFObjectByID(int ID) {
    PDFLPINVOKE.Document_FindPDFObjectByID(swigCPtr, ID);
    PDFObject ret = (PDFObject)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Bookmark search with a depth limit; the overload below omits the limit.
  /// </summary>
  public Bookmark FindBookmark(string title, int maxDepth) {
    PDFLPINVOKE.Document_FindBookmark__SWIG_0(swigCPtr, title, maxDepth);
    Bookmark ret = (Bookmark)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Bookmark search without a depth argument.
  /// </summary>
  public Bookmark FindBookmark(string title) {
    PDFLPINVOKE.Document_FindBookmark__SWIG_1(swigCPtr, title);
    Bookmark ret = (Bookmark)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The callback is passed by handle, and the native bool result is returned after the pending
  /// check.
  /// </summary>
  public bool EnumIndirectPDFObjects(PDFObjectEnumProc enumProc) {
    bool ret = PDFLPINVOKE.Document_EnumIndirectPDFObjects(swigCPtr, PDFObjectEnumProc.getCPtr(enumProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// CreateNameTree and GetNameTree both return their wrapper through the factory; RemoveNameTree
  /// returns nothing.
  /// </summary>
  public NameTree CreateNameTree(string nameTreeName) {
    PDFLPINVOKE.Document_CreateNameTree(swigCPtr, nameTreeName);
    NameTree ret = (NameTree)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public NameTree GetNameTree(string nameTreeName) {
    PDFLPINVOKE.Document_GetNameTree(swigCPtr, nameTreeName);
    NameTree ret = (NameTree)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Removal by name.
  /// </summary>
  public void RemoveNameTree(string nameTreeName) {
    PDFLPINVOKE.Document_RemoveNameTree(swigCPtr, nameTreeName);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// CreateCollection and RemoveCollection take no arguments beyond the handle; the Collection
  /// property reads the result.
  /// </summary>
  public void CreateCollection() {
    PDFLPINVOKE.Document_CreateCollection(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void RemoveCollection() {
    PDFLPINVOKE.Document_RemoveCollection(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Reads one XMP property by namespace and path as a string.
  /// </summary>
  public string GetXMPMetadataProperty(string namespaceName, string path) {
    string ret = PDFLPINVOKE.Document_GetXMPMetadataProperty(swigCPtr, namespaceName, path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Writing also needs a namespace prefix, which the getter does not take.
  /// </summary>
  public void SetXMPMetadataProperty(string namespaceName, string namespacePrefix, string path, string newValue) {
    PDFLPINVOKE.Document_SetXMPMetadataProperty(swigCPtr, namespaceName, namespacePrefix, path, newValue);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The count is meant to pair with GetXMPMetadataArrayItem, whose index argument is passed
  /// through unchecked by this wrapper.
  /// </summary>
  public int CountXMPMetadataArrayItems(string namespaceName, string path) {
    int ret = PDFLPINVOKE.Document_CountXMPMetadataArrayItems(swigCPtr, namespaceName, path);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public string GetXMPMetadataArrayItem(string namespaceName, string path, int index) {
    string ret = PDFLPINVOKE.Document_GetXMPMetadataArrayItem(swigCPtr, namespaceName, path, index);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Writes one array item by index, with the same namespace prefix requirement as
  /// SetXMPMetadataProperty.
  /// </summary>
  public void SetXMPMetadataArrayItem(string namespaceName, string namespacePrefix, string path, int index, string newValue) {
    PDFLPINVOKE.Document_SetXMPMetadataArrayItem(swigCPtr, namespaceName, namespacePrefix, path, index, newValue);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Native merge step; the MergedXMPKeywords property reads a merged keyword string.
  /// </summary>
  public void MergeXMPKeywords() {
    PDFLPINVOKE.Document_MergeXMPKeywords(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Applies one redaction; the overload without arguments applies them without naming one.
  /// </summary>
  public bool ApplyRedactions(Redaction redact) {
    bool ret = PDFLPINVOKE.Document_ApplyRedactions__SWIG_0(swigCPtr, Redaction.getCPtr(redact));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Redaction call with no redaction argument.
  /// </summary>
  public bool ApplyRedactions() {
    bool ret = PDFLPINVOKE.Document_ApplyRedactions__SWIG_1(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Returns the native int result; the overloads add parameters and then a page range.
  /// </summary>
  public int FlattenTransparency() {
    int ret = PDFLPINVOKE.Document_FlattenTransparency__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public int FlattenTransparency(FlattenTransparencyParams params_) {
    int ret = PDFLPINVOKE.Document_FlattenTransparency__SWIG_1(swigCPtr, FlattenTransparencyParams.getCPtr(params_));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Page range variant, with firstPage and lastPage forwarded unchanged.
  /// </summary>
  public int FlattenTransparency(FlattenTransparencyParams params_, int firstPage, int lastPage) {
    int ret = PDFLPINVOKE.Document_FlattenTransparency__SWIG_2(swigCPtr, FlattenTransparencyParams.getCPtr(params_), firstPage, lastPage);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Flattening without an explicit context; the overload takes one.
  /// </summary>
  public bool FlattenOptionalContent() {
    bool ret = PDFLPINVOKE.Document_FlattenOptionalContent__SWIG_0(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public bool FlattenOptionalContent(OptionalContentContext occ) {
    // The fully qualified type name distinguishes the OptionalContentContext type from the
    // Document property of the same name.
    bool ret = PDFLPINVOKE.Document_FlattenOptionalContent__SWIG_1(swigCPtr, Dalrifen.PDFL.OptionalContentContext.getCPtr(occ));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Result comes through the factory; used by CloneAsPDFADocument before the flags are read from
  /// the clone.
  /// </summary>
  internal Document CloneAsPDFADocumentInternal(PDFAConvertType type, PDFAConvertParams params_) {
    PDFLPINVOKE.Document_CloneAsPDFADocumentInternal(swigCPtr, (int)type, PDFAConvertParams.getCPtr(params_));
    Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Called on the cloned document; the native int is cast back to SaveFlags, which C# allows even
  /// for values with no named member.
  /// </summary>
  internal SaveFlags RetrieveCloneAsPDFADocumentSaveFlags() {
    int ret = PDFLPINVOKE.Document_RetrieveCloneAsPDFADocumentSaveFlags(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return (SaveFlags)ret;
  }

  /// <summary>
  /// PDF/X counterpart of CloneAsPDFADocumentInternal.
  /// </summary>
  internal Document CloneAsPDFXDocumentInternal(PDFXConvertType type, PDFXConvertParams params_) {
    PDFLPINVOKE.Document_CloneAsPDFXDocumentInternal(swigCPtr, (int)type, PDFXConvertParams.getCPtr(params_));
    Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// PDF/X counterpart of RetrieveCloneAsPDFADocumentSaveFlags.
  /// </summary>
  internal SaveFlags RetrieveCloneAsPDFXDocumentSaveFlags() {
    int ret = PDFLPINVOKE.Document_RetrieveCloneAsPDFXDocumentSaveFlags(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return (SaveFlags)ret;
  }

  /// <summary>
  /// Returns the native bool from the conversion.
  /// </summary>
  public bool ColorConvertPages(ColorConvertParams params_) {
    bool ret = PDFLPINVOKE.Document_ColorConvertPages(swigCPtr, ColorConvertParams.getCPtr(params_));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The attachments list is turned into a native FileAttachmentPtrVector and passed by handle
  /// together with namesArray.
  /// </summary>
  public void CollectNamesOfTree(PDFArray namesArray, IList<FileAttachment> attachments) {
    PDFLPINVOKE.Document_CollectNamesOfTree(swigCPtr, PDFArray.getCPtr(namesArray), FileAttachmentPtrVector.getCPtr(new FileAttachmentPtrVector((ICollection<FileAttachment>)attachments)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same vector construction as CollectNamesOfTree, with a name tree dictionary as the source.
  /// </summary>
  public void LookForKidsInNameTree(PDFDict nameTree, IList<FileAttachment> attachments) {
    PDFLPINVOKE.Document_LookForKidsInNameTree(swigCPtr, PDFDict.getCPtr(nameTree), FileAttachmentPtrVector.getCPtr(new FileAttachmentPtrVector((ICollection<FileAttachment>)attachments)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Static, so no document handle is involved; the conversion works on file paths and returns the
  /// native bool.
  /// </summary>
  public static bool ConvertToWord(string inputPDFFileFilePath, string outputOfficeFilePath) {
    bool ret = PDFLPINVOKE.Document_ConvertToWord(inputPDFFileFilePath, outputOfficeFilePath);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Static, path-based, like ConvertToWord.
  /// </summary>
  public static bool ConvertToExcel(string inputPDFFileFilePath, string outputOfficeFilePath) {
    bool ret = PDFLPINVOKE.Document_ConvertToExcel(inputPDFFileFilePath, outputOfficeFilePath);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Static, path-based, like ConvertToWord.
  /// </summary>
  public static bool ConvertToPowerPoint(string inputPDFFileFilePath, string outputOfficeFilePath) {
    bool ret = PDFLPINVOKE.Document_ConvertToPowerPoint(inputPDFFileFilePath, outputOfficeFilePath);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Static factory: the Document comes from SWIGObjectFactory, not from a constructor, so no
  /// InternalConstruct transfer happens here.
  /// </summary>
  public static Document FromWebUrl(string url, WebToPDFConvertParams params_, WebConvertInfo info_out) {
    PDFLPINVOKE.Document_FromWebUrl(url, WebToPDFConvertParams.getCPtr(params_), WebConvertInfo.getCPtr(info_out));
    Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Same factory route as FromWebUrl, with a local HTML file path.
  /// </summary>
  public static Document FromHtmlFile(string path, WebToPDFConvertParams params_, WebConvertInfo info_out) {
    PDFLPINVOKE.Document_FromHtmlFile(path, WebToPDFConvertParams.getCPtr(params_), WebConvertInfo.getCPtr(info_out));
    Document ret = (Document)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Returns the native uint result.
  /// </summary>
  public uint FlattenXFAFormFields() {
    uint ret = PDFLPINVOKE.Document_FlattenXFAFormFields(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// No return value, unlike the XFA flatten calls.
  /// </summary>
  public void FlattenAcroFormFields() {
    PDFLPINVOKE.Document_FlattenAcroFormFields(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Returns the native uint result.
  /// </summary>
  public uint ConvertXFAFieldsToAcroFormFields() {
    uint ret = PDFLPINVOKE.Document_ConvertXFAFieldsToAcroFormFields(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// exportType is cast to int, and the native bool is returned.
  /// </summary>
  public bool ExportXFAFormsData(string fileName, XFAFormExportType exportType) {
    bool ret = PDFLPINVOKE.Document_ExportXFAFormsData(swigCPtr, fileName, (int)exportType);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Import from the named file returns the native bool.
  /// </summary>
  public bool ImportXFAFormsData(string fileName) {
    bool ret = PDFLPINVOKE.Document_ImportXFAFormsData(swigCPtr, fileName);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Export with the export type cast to int.
  /// </summary>
  public bool ExportAcroFormsData(string fileName, AcroFormExportType exportType) {
    bool ret = PDFLPINVOKE.Document_ExportAcroFormsData(swigCPtr, fileName, (int)exportType);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Import with the import type cast to int.
  /// </summary>
  public bool ImportAcroFormsData(string fileName, AcroFormImportType importType) {
    bool ret = PDFLPINVOKE.Document_ImportAcroFormsData(swigCPtr, fileName, (int)importType);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// IsDynamicXFA and IsStaticXFA are two separate native queries.
  /// </summary>
  public bool IsDynamicXFA() {
    bool ret = PDFLPINVOKE.Document_IsDynamicXFA(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public bool IsStaticXFA() {
    bool ret = PDFLPINVOKE.Document_IsStaticXFA(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Returns the native uint result.
  /// </summary>
  public uint FlattenXFAFormFieldsAsIfPrinted() {
    uint ret = PDFLPINVOKE.Document_FlattenXFAFormFieldsAsIfPrinted(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Native call with only the document handle.
  /// </summary>
  public void FlattenNonFormAnnotations() {
    PDFLPINVOKE.Document_FlattenNonFormAnnotations(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The page range and the resource type (cast to int) are forwarded, and the callback is passed
  /// by handle.
  /// </summary>
  public void EnumResources(int startPage, int endPage, ResourceType resourceType, PDFObjectEnumProc enumProc) {
    PDFLPINVOKE.Document_EnumResources(swigCPtr, startPage, endPage, (int)resourceType, PDFObjectEnumProc.getCPtr(enumProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// CreateStructTreeRoot returns its result through the factory; the StructTreeRoot property reads
  /// it the same way.
  /// </summary>
  public StructTreeRoot CreateStructTreeRoot() {
    PDFLPINVOKE.Document_CreateStructTreeRoot(swigCPtr);
    StructTreeRoot ret = (StructTreeRoot)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Called only from Dispose(true), before the native delete; the finalizer path never reaches it.
  /// </summary>
  private void DisposeChildren() {
    PDFLPINVOKE.Document_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Read-only, fetched natively on each access.
  /// </summary>
  public string FileName {
    get {
      string ret = PDFLPINVOKE.Document_FileName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The native int is cast to PermissionFlags without range checking.
  /// </summary>
  public PermissionFlags PermissionFlags {
    get {
      int ret = PDFLPINVOKE.Document_PermissionFlags_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (PermissionFlags)ret;
    }
  }

  /// <summary>
  /// Fetched natively on every read, so the value reflects page inserts and deletes made through
  /// this wrapper.
  /// </summary>
  public int NumPages {
    get {
      int ret = PDFLPINVOKE.Document_NumPages_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// A zero native pointer returns null, which differs from an empty list. Otherwise the native
  /// vector is copied into a new List and released, as in GetFonts.
  /// </summary>
  public IList<Font> LoadedFonts {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_LoadedFonts_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (FontVector fonts = new FontVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<Font>((IEnumerable<Font>)fonts);
      }
    }
  }

  /// <summary>
  /// Reads follow the same null-or-copy pattern as LoadedFonts. The setter builds a native vector
  /// from the assigned list.
  /// </summary>
  public IList<PageLabel> PageLabels {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_PageLabels_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (PageLabelVector labels = new PageLabelVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<PageLabel>((IEnumerable<PageLabel>)labels);
      }
    }
    set {
      // A null value is passed to PageLabelVector.getCPtr as null instead of being wrapped in a
      // new vector.
      PDFLPINVOKE.Document_PageLabels_set(swigCPtr, PageLabelVector.getCPtr(value == null ? null : new PageLabelVector((ICollection<PageLabel>)value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// The root is read through the factory on each access.
  /// </summary>
  public Bookmark BookmarkRoot {
    get {
      PDFLPINVOKE.Document_BookmarkRoot_get(swigCPtr);
      Bookmark ret = (Bookmark)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// A zero pointer yields null; otherwise the groups are copied into a new List and the native
  /// vector is disposed.
  /// </summary>
  public IList<OptionalContentGroup> OptionalContentGroups {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_OptionalContentGroups_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (OptionalContentGroupVector groups = new OptionalContentGroupVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<OptionalContentGroup>((IEnumerable<OptionalContentGroup>)groups);
      }
    }
  }

  /// <summary>
  /// The context comes through SWIGObjectFactory on each read.
  /// </summary>
  public OptionalContentContext OptionalContentContext {
    get {
      PDFLPINVOKE.Document_OptionalContentContext_get(swigCPtr);
      OptionalContentContext ret = (OptionalContentContext)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The default configuration comes through the factory.
  /// </summary>
  public OptionalContentConfig DefaultOptionalContentConfig {
    get {
      PDFLPINVOKE.Document_DefaultOptionalContentConfig_get(swigCPtr);
      OptionalContentConfig ret = (OptionalContentConfig)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Same null-or-copy pattern as OptionalContentGroups.
  /// </summary>
  public IList<OptionalContentConfig> OptionalContentConfigs {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_OptionalContentConfigs_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (OptionalContentConfigVector configs = new OptionalContentConfigVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<OptionalContentConfig>((IEnumerable<OptionalContentConfig>)configs);
      }
    }
  }

  /// <summary>
  /// Title, Subject, Author, Keywords, Creator and Producer each forward both get and set straight
  /// to their native accessors, with no caching in the wrapper.
  /// </summary>
  public string Title {
    get {
      string ret = PDFLPINVOKE.Document_Title_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Title_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public string Subject {
    get {
      string ret = PDFLPINVOKE.Document_Subject_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Subject_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public string Author {
    get {
      string ret = PDFLPINVOKE.Document_Author_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Author_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public string Keywords {
    get {
      string ret = PDFLPINVOKE.Document_Keywords_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Keywords_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public string Creator {
    get {
      string ret = PDFLPINVOKE.Document_Creator_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Creator_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public string Producer {
    get {
      string ret = PDFLPINVOKE.Document_Producer_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_Producer_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read and written natively, like the info string properties above.
  /// </summary>
  public string BaseURI {
    get {
      string ret = PDFLPINVOKE.Document_BaseURI_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_BaseURI_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// The enum is cast to int on set and back on get, with no range check on the returned value.
  /// </summary>
  public PageMode PageMode {
    get {
      int ret = PDFLPINVOKE.Document_PageMode_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (PageMode)ret;
    }
    set {
      PDFLPINVOKE.Document_PageMode_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Both InfoDict and Root return a PDFDict read through the factory.
  /// </summary>
  public PDFDict InfoDict {
    get {
      PDFLPINVOKE.Document_InfoDict_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public PDFDict Root {
    get {
      PDFLPINVOKE.Document_Root_get(swigCPtr);
      PDFDict ret = (PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Read-only native int.
  /// </summary>
  public int CompressionLevel {
    get {
      int ret = PDFLPINVOKE.Document_CompressionLevel_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The native byte vector is copied into a new managed array. With Count 0 the copy is skipped
  /// and an empty array is returned, never null; with Count 16, Marshal.Copy reads 16 bytes from
  /// Base.
  /// </summary>
  public byte[] PermanentID {
    get {
      using (ByteVector bytes = new ByteVector(PDFLPINVOKE.Document_PermanentID_get(swigCPtr), true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        byte[] ret = new byte[bytes.Count];
        if (bytes.Count != 0) {
          Marshal.Copy(bytes.Base, ret, 0, bytes.Count);
        }
        return ret;
      }
    }
  }

  /// <summary>
  /// Same copy pattern as PermanentID.
  /// </summary>
  public byte[] InstanceID {
    get {
      using (ByteVector bytes = new ByteVector(PDFLPINVOKE.Document_InstanceID_get(swigCPtr), true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        byte[] ret = new byte[bytes.Count];
        if (bytes.Count != 0) {
          Marshal.Copy(bytes.Base, ret, 0, bytes.Count);
        }
        return ret;
      }
    }
  }

  /// <summary>
  /// A zero pointer yields null; otherwise the attachments are copied into a new List and the
  /// native vector is disposed.
  /// </summary>
  public IList<FileAttachment> Attachments {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_Attachments_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (FileAttachmentPtrVector attachments = new FileAttachmentPtrVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<FileAttachment>((IEnumerable<FileAttachment>)attachments);
      }
    }
  }

  /// <summary>
  /// Read through the factory; CreateCollection and RemoveCollection change what it reports.
  /// </summary>
  public Collection Collection {
    get {
      PDFLPINVOKE.Document_Collection_get(swigCPtr);
      Collection ret = (Collection)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The whole XMP packet as a string, with get and set forwarded natively.
  /// </summary>
  public string XMPMetadata {
    get {
      string ret = PDFLPINVOKE.Document_XMPMetadata_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_XMPMetadata_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only string, separate from the MergeXMPKeywords method.
  /// </summary>
  public string MergedXMPKeywords {
    get {
      string ret = PDFLPINVOKE.Document_MergedXMPKeywords_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Readable and writable flag; IsModified below has no setter.
  /// </summary>
  public bool NeedsSave {
    get {
      bool ret = PDFLPINVOKE.Document_NeedsSave_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_NeedsSave_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Settable native flag, read and written without caching.
  /// </summary>
  public bool RequiresFullSave {
    get {
      bool ret = PDFLPINVOKE.Document_RequiresFullSave_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_RequiresFullSave_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only native flag.
  /// </summary>
  public bool IsModified {
    get {
      bool ret = PDFLPINVOKE.Document_IsModified_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Settable native flag.
  /// </summary>
  public bool DeleteOnClose {
    get {
      bool ret = PDFLPINVOKE.Document_DeleteOnClose_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_DeleteOnClose_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only native flag.
  /// </summary>
  public bool WasRepaired {
    get {
      bool ret = PDFLPINVOKE.Document_WasRepaired_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The three version comparison flags are read-only, and each is computed natively on access.
  /// </summary>
  public bool MajorVersionIsNewerThanCurrentLibrary {
    get {
      bool ret = PDFLPINVOKE.Document_MajorVersionIsNewerThanCurrentLibrary_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public bool MinorVersionIsNewerThanCurrentLibrary {
    get {
      bool ret = PDFLPINVOKE.Document_MinorVersionIsNewerThanCurrentLibrary_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public bool VersionIsOlderThanCurrentLibrary {
    get {
      bool ret = PDFLPINVOKE.Document_VersionIsOlderThanCurrentLibrary_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Settable native flag.
  /// </summary>
  public bool SuppressErrors {
    get {
      bool ret = PDFLPINVOKE.Document_SuppressErrors_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_SuppressErrors_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Settable native flag.
  /// </summary>
  public bool IsEmbedded {
    get {
      bool ret = PDFLPINVOKE.Document_IsEmbedded_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_IsEmbedded_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only, unlike IsOptimized below, which also has a setter.
  /// </summary>
  public bool IsLinearized {
    get {
      bool ret = PDFLPINVOKE.Document_IsLinearized_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public bool IsOptimized {
    get {
      bool ret = PDFLPINVOKE.Document_IsOptimized_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_IsOptimized_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only native flag.
  /// </summary>
  public bool IsPxDF {
    get {
      bool ret = PDFLPINVOKE.Document_IsPxDF_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// String form of the version; MajorVersion and MinorVersion expose the parts as short values
  /// that can also be set.
  /// </summary>
  public string VersionString {
    get {
      string ret = PDFLPINVOKE.Document_VersionString_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The native short is passed through unchanged in both directions.
  /// </summary>
  public short MajorVersion {
    get {
      short ret = PDFLPINVOKE.Document_MajorVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_MajorVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  public short MinorVersion {
    get {
      short ret = PDFLPINVOKE.Document_MinorVersion_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
    set {
      PDFLPINVOKE.Document_MinorVersion_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
  }

  /// <summary>
  /// Read-only native flag.
  /// </summary>
  public bool HasSignature {
    get {
      bool ret = PDFLPINVOKE.Document_HasSignature_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// A zero pointer yields null; otherwise the entries are copied into a new List and the native
  /// vector is disposed.
  /// </summary>
  public IList<RolledBackDocument> RolledBackDocuments {
    get {
      IntPtr cPtr = PDFLPINVOKE.Document_RolledBackDocuments_get(swigCPtr);
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      }
      using (RolledBackDocumentVector documents = new RolledBackDocumentVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new List<RolledBackDocument>((IEnumerable<RolledBackDocument>)documents);
      }
    }
  }

  /// <summary>
  /// The native int is cast to PDDocFormsType.
  /// </summary>
  public PDDocFormsType FormsType {
    get {
      int ret = PDFLPINVOKE.Document_FormsType_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (PDDocFormsType)ret;
    }
  }

  /// <summary>
  /// StructureParentTree, StructureIDTree and StructTreeRoot are all read through SWIGObjectFactory
  /// on each access.
  /// </summary>
  public NumberTree StructureParentTree {
    get {
      PDFLPINVOKE.Document_StructureParentTree_get(swigCPtr);
      NumberTree ret = (NumberTree)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public NameTree StructureIDTree {
    get {
      PDFLPINVOKE.Document_StructureIDTree_get(swigCPtr);
      NameTree ret = (NameTree)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public StructTreeRoot StructTreeRoot {
    get {
      PDFLPINVOKE.Document_StructTreeRoot_get(swigCPtr);
      StructTreeRoot ret = (StructTreeRoot)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }
  }

}
