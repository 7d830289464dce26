/*
 * Wraps a native signing object so .NET code can configure a digital signature and apply it to a
 * Document. Each member forwards to a PDFLPINVOKE entry point with the wrapped handle swigCPtr. It
 * then checks SWIGPendingException and rethrows any error the native side queued during that call.
 * The credential setters, signer details, field properties and policy calls feed values into the
 * native object, and AddDigitalSignature is the member that hands it a Document. Native lifetime
 * follows swigCMemOwn: only an owning wrapper deletes the native object, and ownership can be
 * passed from one wrapper to another.
 */
namespace Dalrifen.PDFL {

public partial class SignDoc : System.IDisposable {
  /// <summary>
  /// Native pointer for this wrapper. HandleRef keeps the wrapper reachable for the length of a
  /// native call, so the finalizer cannot delete the object mid-call. It is reset to a zero handle
  /// once disposed.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  /// <summary>
  /// True when this wrapper must delete the native object. It is cleared when ownership is handed
  /// on or the object is deleted, so deletion happens at most once.
  /// </summary>
  protected bool swigCMemOwn;

  /// <summary>
  /// Wraps an existing native pointer; cMemoryOwn decides whether disposing this wrapper deletes
  /// the native object.
  /// </summary>
  internal SignDoc(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  /// <summary>
  /// A null wrapper yields a zero handle, so passing null to a native call sends a null pointer
  /// instead of throwing on the managed side.
  /// </summary>
  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(SignDoc obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Reached only if Dispose was never called; passing false skips DisposeChildren during
  /// finalization.
  /// </summary>
  ~SignDoc() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    // The native object has already been released, so finalization would have nothing left to do.
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    // The lock serializes concurrent Dispose calls; the second caller sees a zero handle and does
    // nothing.
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if(swigCMemOwn) {
          if (disposing)
          {
            DisposeChildren();
          }
          // Cleared before the delete call so that no later path can delete the same pointer
          // twice.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_SignDoc(swigCPtr);
        }
        // Reset even when this wrapper did not own the object, so a non-owning wrapper stops
        // pointing at memory that its owner may free.
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  /// <summary>
  /// The pointer argument is not used; the wrapper comes from SWIGObjectFactory instead of being
  /// built from the pointer.
  /// </summary>
  internal static SignDoc ConstructorRetrieve(global::System.IntPtr ignored) {
    return (SignDoc)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Marker type that selects the ownership-moving constructor below instead of the public one.
  /// </summary>
  internal enum InternalConstruct {
    Signifier
  }

  /// <summary>
  /// Adopts rhs's native pointer and its ownership flag, then clears rhs's flag so that only this
  /// wrapper will delete the native object. A null rhs gives an empty, non-owning wrapper.
  /// </summary>
  internal SignDoc(SignDoc rhs, InternalConstruct signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      swigCMemOwn = false;
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
      swigCMemOwn = rhs.swigCMemOwn;
      rhs.swigCMemOwn = false;
    }
  }

  /// <summary>
  /// Construction runs as a chain: new_SignDoc creates the native object, ConstructorRetrieve
  /// fetches a wrapper from the factory, and the InternalConstruct constructor moves that wrapper's
  /// handle and ownership here. new InternalConstruct() is simply the Signifier value. The
  /// pending-exception check runs after the whole chain, so a native failure surfaces as an
  /// exception from this constructor.
  /// </summary>
  public SignDoc() : this(ConstructorRetrieve(PDFLPINVOKE.new_SignDoc()), new InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetFieldObject(int aValue, int bValue) {
    PDFLPINVOKE.SignDoc_SetFieldObject(swigCPtr, aValue, bValue);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The storage format is sent as its integer value, and certSize travels separately from the
  /// string; it is not derived from signerCert here.
  /// </summary>
  public void SetNonPfxSignerCert(string signerCert, uint certSize, CredentialStorageFmt storageFmt) {
    PDFLPINVOKE.SignDoc_SetNonPfxSignerCert(swigCPtr, signerCert, certSize, (int)storageFmt);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetNonPfxPrivateKey(string privateKey, uint keySize, CredentialStorageFmt storageFmt) {
    PDFLPINVOKE.SignDoc_SetNonPfxPrivateKey(swigCPtr, privateKey, keySize, (int)storageFmt);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetNonPfxPassPhrase(string passPhrase, uint passphraseSize, CredentialStorageFmt storageFmt) {
    PDFLPINVOKE.SignDoc_SetNonPfxPassPhrase(swigCPtr, passPhrase, passphraseSize, (int)storageFmt);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Unlike the other credential setters, this one takes no size argument.
  /// </summary>
  public void SetPfxCredentials(string credentials, CredentialStorageFmt storageFmt) {
    PDFLPINVOKE.SignDoc_SetPfxCredentials(swigCPtr, credentials, (int)storageFmt);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void SetPfxPassPhrase(string passphrase, uint passphraseSize, CredentialStorageFmt storageFmt) {
    PDFLPINVOKE.SignDoc_SetPfxPassPhrase(swigCPtr, passphrase, passphraseSize, (int)storageFmt);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// displayTraits crosses as its integer value; the strings and the opacity are passed as given.
  /// </summary>
  public void SetSignerInfo(string logoFilePath, float logoOpacity, string name, string location, string reason, string contactInfo, DisplayTraits displayTraits) {
    PDFLPINVOKE.SignDoc_SetSignerInfo(swigCPtr, logoFilePath, logoOpacity, name, location, reason, contactInfo, (int)displayTraits);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// getCPtr turns a null monitor into a null pointer, so null reaches the native call unchanged.
  /// </summary>
  public void CreateProgressMonitor(ProgressMonitor progMon) {
    PDFLPINVOKE.SignDoc_CreateProgressMonitor(swigCPtr, ProgressMonitor.getCPtr(progMon));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void CreateCancelProc(CancelProc cancelProc) {
    PDFLPINVOKE.SignDoc_CreateCancelProc(swigCPtr, CancelProc.getCPtr(cancelProc));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Document.getCPtr maps a null document to a null pointer, so null is not rejected on the
  /// managed side.
  /// </summary>
  public void AddDigitalSignature(Document document) {
    PDFLPINVOKE.SignDoc_AddDigitalSignature(swigCPtr, Document.getCPtr(document));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Returns the native integer result only once no pending exception is found.
  /// </summary>
  public int AddSigPolicy(string oid) {
    int ret = PDFLPINVOKE.SignDoc_AddSigPolicy(swigCPtr, oid);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  public void AddSigPolicyQualifierURI(string uri) {
    PDFLPINVOKE.SignDoc_AddSigPolicyQualifierURI(swigCPtr, uri);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void AddSigPolicyQualifierUserNotice(string displayText, string org, System.Collections.Generic.IList<long> noticeNos) {
    // The managed list is wrapped in a new Int64Vector so that the native side receives a vector
    // pointer.
    PDFLPINVOKE.SignDoc_AddSigPolicyQualifierUserNotice(swigCPtr, displayText, org, Int64Vector.getCPtr(new Int64Vector(noticeNos)));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Called only from Dispose(true), before the native delete, so children are released while the
  /// parent still exists.
  /// </summary>
  private void DisposeChildren() {
    PDFLPINVOKE.SignDoc_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Enum values cross as int in both directions; a native value with no named member still casts
  /// into SignatureFieldID.
  /// </summary>
  public SignatureFieldID FieldID {
    set {
      PDFLPINVOKE.SignDoc_FieldID_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      SignatureFieldID ret = (SignatureFieldID)PDFLPINVOKE.SignDoc_FieldID_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string FieldName {
    set {
      PDFLPINVOKE.SignDoc_FieldName_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.SignDoc_FieldName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public uint SignatureBoxPageNumber {
    set {
      PDFLPINVOKE.SignDoc_SignatureBoxPageNumber_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      uint ret = PDFLPINVOKE.SignDoc_SignatureBoxPageNumber_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /// <summary>
  /// The setter passes value's native handle. The getter ignores the returned pointer and takes the
  /// Rect from SWIGObjectFactory.
  /// </summary>
  public Rect SignatureBoxRectangle {
    set {
      PDFLPINVOKE.SignDoc_SignatureBoxRectangle_set(swigCPtr, Rect.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      global::System.IntPtr cPtr = PDFLPINVOKE.SignDoc_SignatureBoxRectangle_get(swigCPtr);
      Rect ret = (Rect)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public DigestCategory DigestCategory {
    set {
      PDFLPINVOKE.SignDoc_DigestCategory_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      DigestCategory ret = (DigestCategory)PDFLPINVOKE.SignDoc_DigestCategory_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public SignatureType DocSignType {
    set {
      PDFLPINVOKE.SignDoc_DocSignType_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      SignatureType ret = (SignatureType)PDFLPINVOKE.SignDoc_DocSignType_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public CredentialDataFmt CredentialDataFormat {
    set {
      PDFLPINVOKE.SignDoc_CredentialDataFormat_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      CredentialDataFmt ret = (CredentialDataFmt)PDFLPINVOKE.SignDoc_CredentialDataFormat_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string OutputPath {
    set {
      PDFLPINVOKE.SignDoc_OutputPath_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.SignDoc_OutputPath_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
