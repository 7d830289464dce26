namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

/**
 * Group Class.
 *
 * An element that contains a graphics state and a Content.
 * The geometry of a group is inherited from Element.
 * See the section of the PDF Reference entitled
 * \e Groups for more information.<BR>
 * A Group can be created directly, but it is generally preferable to use
 * an existing Group
 * in a Document that was created from a PDF file or by another PDFL call, such as
 * PageAssembly::EditStart(EditMode) or Page::CreateElements.<BR>
 * Some Group functions operate on the entire Element tree, while others do not. This is a
 * PDF 1.6 specification 3D Advanced Functionality
 * representation of a Group:<BR>
 * Group
 * <LI style="list-style-type:disc">ExtendedGraphicState</LI>
 * <LI style="list-style-type:disc">Content<BR>
 * <LI style="list-style-type:disc">Tag</LI>
 * <LI style="list-style-type:disc">Element<BR></LI>
 * </LI></LI><BR/>
 * @see The section of the PDF Reference entitled Transparency.
 */
public class Group : Element {
  /// <summary>
  /// Keeps the Group-typed pointer, while the base Element keeps the upcast pointer to the same
  /// native object.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal Group(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Group_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Group obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// Deletes through delete_Group only when owning. The inherited flag is cleared before
  /// base.Dispose runs.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          if (disposing)
            DisposeChildren();
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Group(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static Group ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Group)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
  }

  /// <summary>
  /// Shares rhs's handle. Ownership is handled by the base constructor, and a null rhs gives a zero
  /// handle.
  /// </summary>
  internal Group(Group rhs, Element.InternalConstruct signifier) : base(rhs, signifier) {
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  public Group() : this(ConstructorRetrieve(PDFLPINVOKE.new_Group__SWIG_0()), new Element.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Group(Content content) : this(ConstructorRetrieve(PDFLPINVOKE.new_Group__SWIG_1(Content.getCPtr(content))), new Element.InternalConstruct()) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The copy is produced natively and taken from the object factory queue, so the native call must
  /// come first.
  /// </summary>
  public Group Clone() {
    PDFLPINVOKE.Group_Clone__SWIG_0(swigCPtr);
    Group ret = (Group)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The flags are passed to the native side as an int.
  /// </summary>
  public Group Clone(ElementCloneFlags cloneFlags) {
    PDFLPINVOKE.Group_Clone__SWIG_1(swigCPtr, (int)cloneFlags);
    Group ret = (Group)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /// <summary>
  /// The profile and intent are passed as ints. The resulting Group comes from the object factory
  /// and must be retrieved right after the native call.
  /// </summary>
  public Group ColorConvert(Document document, ColorProfile prof, RenderIntent intent, bool embed) {
    PDFLPINVOKE.Group_ColorConvert(swigCPtr, Document.getCPtr(document), (int)prof, (int)intent, embed);
    Group ret = (Group)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  private void DisposeChildren() {
    PDFLPINVOKE.Group_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Reads and writes go through native calls. The getter takes its Content from the object factory
  /// after the native call.
  /// </summary>
  public Content Content { 
    set {
      PDFLPINVOKE.Group_Content_set(swigCPtr, Content.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.Group_Content_get(swigCPtr);
      Content ret = (Content)(PDFLPINVOKE.SWIGObjectFactory.Retrieve());
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

}

}
