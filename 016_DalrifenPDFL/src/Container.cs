namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

/** @brief The C# interface to the corresponding Adobe PDF Library type.
  @xmlonly
<TrialTag Text="Java available in new trial"></TrialTag>
  @endxmlonly

  */
public class Container : Element {
  /// <summary>
  /// This is a separate handle for the Container part. The base Element holds the upcast pointer to
  /// the same native object.
  /// </summary>
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  /// <summary>
  /// The base receives the pointer converted to its Element part, and the ownership flag is stored
  /// in the base.
  /// </summary>
  internal Container(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Container_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Container obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        // swigCMemOwn is the inherited flag shared with Element. It is cleared before
        // delete_Container and before base.Dispose runs.
        if (swigCMemOwn) {
          if (disposing) {
            DisposeChildren();
          }
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Container(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      // This runs whether or not the Container handle was still set, so the base part is always
      // released too, under the same lock.
      base.Dispose(disposing);
    }
  }

/** @cond included_for_C_code */
/***INTERNAL METHODS:   The methods below can be seen in the generated interfaces but are for internal use and should NOT be visible in documentation */

  internal static Container ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Container)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

// Move ownership of the object represented by rhs to lhs
  internal Container(Container rhs, InternalConstruct signifier) : base(rhs, signifier) {
/* If rhs is null, lhs should be null. */
    if (rhs == null) {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
// Ownership is moved from rhs to lhs by the base class constructor.
    } else {
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

/***END OF INTERNAL METHODS *****/

/** @endcond */

  /** @brief Constructs a new container object without a marked content tag.

  @note  The resulting object will qualify as a container (Container.IsContainer is true).
  */
  public Container() : this(ConstructorRetrieve(PDFLPINVOKE.new_Container__SWIG_0()), InternalConstruct.Signifier) {
    // The new container has no marked content tag, so the "OC" tag fallback in IsCurrentlyVisible
    // cannot apply until a tag or an OCMD is set.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @brief Constructs a new container object with a marked content tag

  @note The resulting object will qualify as a container (Container.isContainer returns true).

  @param[in] mcTag The container's marked content tag. It describes the container type.
  */
  public Container(string mcTag) : this(ConstructorRetrieve(PDFLPINVOKE.new_Container__SWIG_1(mcTag)), InternalConstruct.Signifier) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** 
    @e Version 9.0.0
    @brief Constructs a new container object.

      This version also takes a PDFDict property list and a boolean.

      @note The resulting object will qualify as a container (Container.isContainer is true).

      @param[in] mcTag The container's marked content tag. It describes the container type.
      @param[in] propertyList is a pointer to a PDF property list dictionary.
      The client owns the dictionary. The ContainerObject does not increment the dictionary reference count.
      @param[in] isInline <code>true</code> if it is an inline container, <code>false</code> otherwise.
      @throws NullPointerException if the mcTag provided cannot be converted to an ASAtom
      where Dalrifen::NullPointer is thrown.
      */
  public Container(string mcTag, PDFDict propertyList, bool isInline) : this(ConstructorRetrieve(PDFLPINVOKE.new_Container__SWIG_2(mcTag, PDFDict.getCPtr(propertyList), isInline)), InternalConstruct.Signifier) {
    // The property dictionary's reference count is not incremented. The caller must keep
    // propertyList alive for as long as this container uses it.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @brief Duplicates this Container object. Caller owns the returned Container.

  @return The newly created container.
  */
  public Container Clone() {
    PDFLPINVOKE.Container_Clone__SWIG_0(swigCPtr);
    // The new Container is taken from SWIGObjectFactory after the native call. The caller owns it
    // and is responsible for disposing it.
    Container ret = (Container)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** @brief Duplicates this Container object. Caller owns the returned Container.
    @param[in] cloneFlags information related to how elements are cloned.  The available flags can be set in any combination
    using bitwise OR and include:
      - ElementCloneFlags#HandleNone
      - ElementCloneFlags#HandleCopy
      - ElementCloneFlags#HandleMove
      - ElementCloneFlags#HandleClone
    If cloneFlags is zero then treat it the same as HandleNone.

  @return The newly created container.
  */
  public Container Clone(ElementCloneFlags cloneFlags) {
    // The flags travel as one combined int, and a value of 0 behaves like HandleNone.
    PDFLPINVOKE.Container_Clone__SWIG_1(swigCPtr, (int)cloneFlags);
    Container ret = (Container)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** @brief Checks if a container is visible by examining its optional content membership dictionary (OCMD).
  @param[in] occ Provides a useful pre-set configuration of optional content. This can hurt performance because
  it will alter the visibility of optional content groups in and outside the container.
  @pre Requires a previously constructed optional context.

  @return @c true if the container is visible, @c false otherwise.
  
  @remark The OC context provides information on visibility settings for optional content groups contained in a document. 
  @par
  An Optional Content Membership Dictionary (OCMD) serves to express complex relationships between optional content
  groups. This method determines container visibility based on an expression referenced by the class' OCMD.
  @par
  If the container has no OCMD, we cannot use that mechanism. The backup mechanism for determining
  visibility uses the container's marked content tag. If the tag is "OC", the class determines visibility as if it were
  referenced by a optional content group dictionary, OCG. If it is, OC::isVisible returns true. If the tag is not "OC",
  the class cannot test for visibility and returns false.
  @par
  It's also possible that a container qualifies for neither visibility test. If so, it returns false.

  */
  public bool IsCurrentlyVisible(OptionalContentContext occ) {
    // A null occ is passed as a null pointer, although the precondition asks for a constructed
    // context. When neither the OCMD nor an "OC" tag applies, the result is false rather than an
    // exception.
    bool ret = PDFLPINVOKE.Container_IsCurrentlyVisible__SWIG_0(swigCPtr, OptionalContentContext.getCPtr(occ));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** @brief Checks if a container is visible by examining its optional content membership dictionary (OCMD).
  @param[in] occ Provides a useful pre-set configuration of optional content. This can hurt performance because
  it will alter the visibility of optional content groups in and outside the container.
  @param[in] content Provides a container's environment, which, like the optional content context, can alter container visibility.
  @pre Requires a previously constructed optional context.

  @return @c true if the container is visible, @c false otherwise.
  
  @remark The OC context provides information on visibility settings for optional content groups contained in a document. 
  @par
  An Optional Content Membership Dictionary (OCMD) serves to express complex relationships between optional content
  groups. This method determines container visibility based on an expression referenced by the class' OCMD.
  @par
  If the container has no OCMD, we cannot use that mechanism. The backup mechanism for determining
  visibility uses the container's marked content tag. If the tag is "OC", the class determines visibility as if it were
  referenced by a optional content group dictionary, OCG. If it is, OC::isVisible returns true. If the tag is not "OC",
  the class cannot test for visibility and returns false.
  @par
  It's also possible that a container qualifies for neither visibility test. If so, it returns false.

  */
  public bool IsCurrentlyVisible(OptionalContentContext occ, Content content) {
    // Same check, with content adding the container's surroundings. A null content is passed as a
    // null pointer.
    bool ret = PDFLPINVOKE.Container_IsCurrentlyVisible__SWIG_1(swigCPtr, OptionalContentContext.getCPtr(occ), Content.getCPtr(content));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /** 
    @e Version 7.0.0
    @brief Changes the visibility setting of a container by altering its optional content group dictionary or
     optional content membership dictionary.

    @param[in] occ Provides a useful pre-set configuration of optional content. Because the results
    of the method cannot be tracked without this, calls to MakeVisible without an OptionalContentContext should be
    used sparingly.
    @pre A previously constructed optional context. Calls to MakeVisible without an OptionalContentContext
    should be used sparingly.
  @param[in] content providing a container's environment. This can be used to determine visibility.

    @note The container must have an optional content group dictionary or an optional content membership dictionary 
    for the container visibility to change.

    @returns true if successful, and false otherwise.
    */
  public bool MakeVisible(OptionalContentContext occ, Content content) {
    // Returns false, not an exception, when the container has neither an optional content group
    // dictionary nor an OCMD to change.
    bool ret = PDFLPINVOKE.Container_MakeVisible(swigCPtr, OptionalContentContext.getCPtr(occ), Content.getCPtr(content));
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

  /**
    @e Version 10.0.0
    @brief Performs a conversion on the Container to change its ColorProfile for specified intent.

    @param[in] document The Document this container relates to.
    @param[in] prof The ColorProfile the conversion will convert to.
    @param[in] intent The color rendering intent to use for the conversion.
    @param[in] embed Whether this conversion should add an OutputIntent and embed the ICC Profile associated with the output profile if possible.
    
    @return Container.

    @remark This function affects only the immediate page contents, it does not alter named resources. Headers and 
    footers are typically named resources because each one is clearly defined and can be used again.
    */
    public Container ColorConvert(Document document, ColorProfile prof, RenderIntent intent, bool embed) {
        // Only the immediate page contents are converted, and named resources such as headers keep
        // their colours. When embed is true, an OutputIntent and the output ICC profile may be
        // added to document.
        PDFLPINVOKE.Container_ColorConvert(swigCPtr, Document.getCPtr(document), (int)prof, (int)intent, embed);
        Container ret = (Container)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
    }

  void DisposeChildren() {
    PDFLPINVOKE.Container_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /** @brief Gets/Sets the marked content tag that identifies a type of container.

  A distiller analysis indicates that people use a consistent set of tags to describe the different types of containers.
  A standardized set of tags would make containers easier to use. The standard would include container types from
  optional content, logical structure, tagged text, and others. The standard would also invite containers that fall 
  outside existing types. This way, we might arrive at a tagging standard now, and extend it later as necessary.
  */
  public string MarkedContentTag {
    set {
      // The tag names the container type. An "OC" tag lets IsCurrentlyVisible fall back to
      // optional content group rules when no OCMD is set.
      PDFLPINVOKE.Container_MarkedContentTag_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      string ret = PDFLPINVOKE.Container_MarkedContentTag_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @brief Gets/Sets the container's contents.

  @retval content is a reference to the contents.
  */
  public Dalrifen.PDFL.Content Content {
    set {
      // A null value is passed as a null native pointer.
      PDFLPINVOKE.Container_Content_set(swigCPtr, Content.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.Container_Content_get(swigCPtr);
      Dalrifen.PDFL.Content ret = (Dalrifen.PDFL.Content)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @e Version 7.0.0 
    @brief Gets/Sets the optioanl content membership dictionary.
    
    @return OCMD is a pointer to the optional content membership dictionary.
    */
  public Dalrifen.PDFL.OptionalContentMembershipDict OptionalContentMembershipDict {
    set {
      // Whether an OCMD is set decides which visibility test IsCurrentlyVisible uses. The tag
      // fallback applies only when no OCMD is set.
      PDFLPINVOKE.Container_OptionalContentMembershipDict_set(swigCPtr, OptionalContentMembershipDict.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } 
    get {
      PDFLPINVOKE.Container_OptionalContentMembershipDict_get(swigCPtr);
      Dalrifen.PDFL.OptionalContentMembershipDict ret = (Dalrifen.PDFL.OptionalContentMembershipDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    } 
  }

  /** @cond included_for_C_code */
  /** @e Version 5.0.0 
    @brief Gets the container's property dictionary.
    
    @return an opaque pointer to the container's property dictionary. @li If the container did not have a property
    dictionary, a new, empty pointer is returned.
    */
  public Dalrifen.PDFL.PDFDict PDFDict {
    get {
      // A container without a property dictionary yields a new, empty one.
      PDFLPINVOKE.Container_PDFDict_get(swigCPtr);
      Dalrifen.PDFL.PDFDict ret = (Dalrifen.PDFL.PDFDict)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }
/** @endcond */
}

}
