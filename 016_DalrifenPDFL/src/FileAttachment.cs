/*
 * Wraps a native file attachment that is created for a Document from a file path, with an optional
 * key name. Its contents can be written to a path or to a .NET Stream and replaced from a path. It
 * also holds per-field number and string values keyed by a CollectionSchemaField. To save to a
 * Stream, the Stream is wrapped in a StreamFile and passed to the native writer through
 * SaveAttachmentToStreamInternal. Disposal deletes the native object only while this wrapper owns
 * it.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public partial class FileAttachment : IDisposable {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;
  protected bool swigCMemOwn;

  internal FileAttachment(global::System.IntPtr cPtr, bool cMemoryOwn) {
    swigCMemOwn = cMemoryOwn;
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(FileAttachment obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  ~FileAttachment() {
    Dispose(false);
  }

  public void Dispose() {
    Dispose(true);
    global::System.GC.SuppressFinalize(this);
  }

  public virtual void Dispose(bool disposing) {
    lock(this) {
      if(swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if(disposing) {
            // DisposeChildren runs before the native delete, while the handle still points at a
            // live object.
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_FileAttachment(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
    }
  }

  public void SaveToStream(System.IO.Stream stream) {
    // StreamFile is passed where a CDotNetStreamFile is expected, so by the language rules it must
    // be one or convert to one. The native save writes through it to the given Stream.
    StreamFile csDest = new StreamFile(stream);
    SaveAttachmentToStreamInternal(csDest);
  }

  internal static FileAttachment ConstructorRetrieve(global::System.IntPtr ignored) {
    global::System.Object o = PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    return (FileAttachment)o;
  }

  internal enum InternalConstruct {
    Signifier
  }

  internal FileAttachment(FileAttachment rhs, InternalConstruct signifier) {
    if (rhs == null)
    { swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero); swigCMemOwn = false; return; }
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    swigCMemOwn = rhs.swigCMemOwn;
    // The source keeps its handle but loses the delete duty, so only this instance deletes the
    // native attachment.
    rhs.swigCMemOwn = false;
  }

  /// <summary>
  /// This overload passes no key name; the three-argument overload below adds keyName. Any native
  /// failure surfaces as the pending exception thrown after construction.
  /// </summary>
  public FileAttachment(Document doc, string fileName) : this(ConstructorRetrieve(PDFLPINVOKE.new_FileAttachment__SWIG_0(Document.getCPtr(doc), fileName)), default(InternalConstruct))
{
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public FileAttachment(Document doc, string fileName, string keyName) : this(ConstructorRetrieve(PDFLPINVOKE.new_FileAttachment__SWIG_1(Document.getCPtr(doc), fileName, keyName)), default(InternalConstruct))
{
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The native side returns an unsigned 32-bit value, so the size can never be negative.
  /// </summary>
  public uint FileSize {
    get {
      uint ret = PDFLPINVOKE.FileAttachment_FileSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public string FileName {
    get {
      string ret = PDFLPINVOKE.FileAttachment_FileName_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public AFRelationship AFRelationship {
    set {
      // The value is stored natively as an int. Reading casts it back without checking that a
      // named AFRelationship member exists.
      PDFLPINVOKE.FileAttachment_AFRelationship_set(swigCPtr, (int)value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      AFRelationship ret = (AFRelationship)PDFLPINVOKE.FileAttachment_AFRelationship_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  public void SaveToFile(string fileName) {
    PDFLPINVOKE.FileAttachment_SaveToFile(swigCPtr, fileName);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public void UpdateFromFile(string fileName) {
    PDFLPINVOKE.FileAttachment_UpdateFromFile(swigCPtr, fileName);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Stores a float under the given schema field; GetCollectionItemNumber reads it back for the
  /// same field.
  /// </summary>
  public void SetCollectionItemNumber(CollectionSchemaField collectionField, float value) {
    PDFLPINVOKE.FileAttachment_SetCollectionItemNumber(swigCPtr, CollectionSchemaField.getCPtr(collectionField), value);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public float GetCollectionItemNumber(CollectionSchemaField collectionField) {
    float ret = PDFLPINVOKE.FileAttachment_GetCollectionItemNumber(swigCPtr, CollectionSchemaField.getCPtr(collectionField));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// This is the string counterpart of SetCollectionItemNumber and is keyed by the same kind of
  /// schema field.
  /// </summary>
  public void SetCollectionItemString(CollectionSchemaField collectionField, string value) {
    PDFLPINVOKE.FileAttachment_SetCollectionItemString(swigCPtr, CollectionSchemaField.getCPtr(collectionField), value);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public string GetCollectionItemString(CollectionSchemaField collectionField) {
    string ret = PDFLPINVOKE.FileAttachment_GetCollectionItemString(swigCPtr, CollectionSchemaField.getCPtr(collectionField));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// Being internal, this method can be called only inside the assembly. Public callers reach it
  /// through SaveToStream, which builds the stream adapter first.
  /// </summary>
  internal void SaveAttachmentToStreamInternal(CDotNetStreamFile dest) {
    PDFLPINVOKE.FileAttachment_SaveAttachmentToStreamInternal(swigCPtr, CDotNetStreamFile.getCPtr(dest));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  private void DisposeChildren() {
    PDFLPINVOKE.FileAttachment_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }
}

}
