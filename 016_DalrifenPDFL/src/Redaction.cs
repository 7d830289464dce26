/*
 * Wraps a native redaction annotation so managed code can create one on a page, read and change
 * its appearance settings, and release the native object. Each public constructor copies the
 * regions into a QuadVector, turns wrapper arguments into handles, calls a numbered native
 * creation function, takes the resulting wrapper from PDFLPINVOKE.SWIGObjectFactory, and adopts
 * that wrapper's native pointer. Properties forward each get and set to a matching native accessor
 * through the stored handle. Each constructor, property accessor and SetFillColor checks
 * PDFLPINVOKE.SWIGPendingException afterwards, so a native error surfaces as a managed exception.
 * Dispose deletes the native object only while this wrapper owns it, and releases child objects
 * first when called with disposing set to true.
 */
namespace Dalrifen.PDFL {

using System;
using System.Runtime.InteropServices;

public class Redaction : Annotation {
  /// <summary>
  /// Native pointer used for every Redaction_* call. HandleRef ties it to this wrapper, so the
  /// wrapper stays reachable until each native call returns. It becomes IntPtr.Zero after Dispose,
  /// or when the copy constructor is given a null source.
  /// </summary>
  private HandleRef swigCPtr;

  /// <summary>
  /// Wraps an existing native pointer. The base receives the pointer converted by
  /// Redaction_SWIGUpcast, while this class keeps the unconverted one for its own calls, so the two
  /// views of one native object need not hold the same address. cMemoryOwn decides whether Dispose
  /// later deletes the native object.
  /// </summary>
  internal
  Redaction
  (
    IntPtr cPtr,
    bool cMemoryOwn
  ) : base(PDFLPINVOKE.Redaction_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new HandleRef(this, cPtr);
  }

  /// <summary>
  /// Null-tolerant accessor for passing a Redaction to native code. A null wrapper yields a
  /// HandleRef holding IntPtr.Zero instead of a NullReferenceException, so native functions see a
  /// zero pointer for a missing argument.
  /// </summary>
  internal
  static
  HandleRef
  getCPtr
  (
    Redaction obj
  ) {
    if
    (
      obj != null
    ) {
      return obj.swigCPtr;
    } else {
      return new HandleRef(null, IntPtr.Zero);
    }
  }

  public
  override
  void
  Dispose
  (
    bool disposing
  ) {
    // The lock covers the whole release, so two threads disposing the same wrapper cannot both see
    // a non-zero handle and both reach delete_Redaction.
    lock(this) {
      if
      (
        swigCPtr.Handle != IntPtr.Zero
      ) {
        // Only an owning wrapper deletes the native object; a non-owning wrapper, such as one
        // built over a borrowed pointer, just drops its handle below.
        if
        (
          swigCMemOwn
        ) {
          // Child cleanup runs only on explicit disposal. It must come before delete_Redaction and
          // before swigCPtr is zeroed, because DisposeChildren works through that same handle. If
          // it throws, swigCMemOwn stays true and the native object is not deleted.
          if
          (
            disposing
          ) {
            DisposeChildren();
          }
          // Ownership is cleared before the delete, so a repeated Dispose on this wrapper cannot
          // call delete_Redaction a second time for the same pointer.
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Redaction(swigCPtr);
        }
        // After this, later Dispose calls skip the whole release block. Any property call made
        // after disposal passes a zero pointer to native code.
        swigCPtr = new HandleRef(null, IntPtr.Zero);
      }
      // Runs on every call, including repeats after the handle is already zero, so the base
      // class's own disposal is never skipped.
      base.Dispose(disposing);
    }
  }

  /// <summary>
  /// Ignores the pointer it is given and instead returns the next object from
  /// PDFLPINVOKE.SWIGObjectFactory.Retrieve, cast to Redaction. Because C# evaluates arguments
  /// first, the native creation call passed in as the argument always runs before Retrieve. A null
  /// from the factory yields null here, and an object of another type makes the cast throw
  /// InvalidCastException.
  /// </summary>
  internal
  static
  Redaction
  ConstructorRetrieve
  (
    IntPtr ignored
  ) {
    return (Redaction) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  /// <summary>
  /// Builds a second wrapper that shares rhs's native pointer rather than copying the native
  /// object. The public constructors use it, selected by the default(Annotation.InternalConstruct)
  /// signifier, to adopt the wrapper returned by ConstructorRetrieve. A null rhs leaves swigCPtr at
  /// IntPtr.Zero.
  /// </summary>
  internal Redaction(
    Redaction rhs,
    Annotation.InternalConstruct
    signifier
  ) : base(rhs, signifier) {
    if
    (
      rhs == null
    ) {
      swigCPtr = new HandleRef(null, IntPtr.Zero);
    } else {
      // Only the raw pointer is reused. The new HandleRef names this object as its wrapper, so rhs
      // does not have to stay reachable for later calls through this instance.
      swigCPtr = new HandleRef(this, rhs.swigCPtr.Handle);
    }
  }

  /// <summary>
  /// Fullest overload of the string-font family: page, regions, then every appearance option
  /// including fontName, textSize, repeat and scaleToFit. The steps run in a fixed order: the
  /// QuadVector copy is made, the arguments are converted, new_Redaction__SWIG_0 runs,
  /// ConstructorRetrieve fetches the wrapper, and the copy constructor adopts its pointer. Only
  /// after all of this does the body below run.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    string fontName,
    double textSize,
    bool repeat,
    bool scaleToFit
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_0(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), fontName, textSize, repeat, scaleToFit)), default(Annotation.InternalConstruct)) {
    // Because this check runs only after the chained constructors finish, a native failure during
    // creation is thrown here, after ConstructorRetrieve and the pointer copy have already run.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Same as the previous overload without scaleToFit. The omitted setting is left to
  /// new_Redaction__SWIG_1.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    string fontName,
    double textSize,
    bool repeat
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_1(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), fontName, textSize, repeat)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Each overload from here to the two-argument form drops one more trailing parameter and calls
  /// the next-numbered new_Redaction__SWIG_ function. Settings that are not passed are left to that
  /// native function.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    string fontName,
    double textSize
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_2(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), fontName, textSize)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    string fontName
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_3(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), fontName)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_4(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_5(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Stops at fillOpacity, so no overlay text, text colour or font name is sent at creation. The
  /// OverlayText, TextColor and FontFace properties can still set them afterwards.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_6(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_7(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_8(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_9(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_10(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted, drawBorder)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor,
    bool fillRedacted
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_11(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor), fillRedacted)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// With three arguments, the static type of the third argument selects between this Color form
  /// (new_Redaction__SWIG_12) and the Font form further down (new_Redaction__SWIG_26).
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Color internalColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_12(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Color.getCPtr(internalColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Shortest form: only the page and the regions. Every appearance setting is left to
  /// new_Redaction__SWIG_13 and can be changed afterwards through the properties.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_13(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Second family of 13 overloads. A Font object comes right after the regions instead of a
  /// fontName string after textColor; otherwise the parameter order matches the first family. The
  /// forms run from this full one down to page, regions and font, each dropping one trailing
  /// parameter and calling the next-numbered native function.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    double textSize,
    bool repeat,
    bool scaleToFit
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_14(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), textSize, repeat, scaleToFit)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    double textSize,
    bool repeat
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_15(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), textSize, repeat)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor,
    double textSize
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_16(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor), textSize)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText,
    Color textColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_17(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText, Color.getCPtr(textColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity,
    string overlayText
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_18(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity, overlayText)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor,
    double fillOpacity
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_19(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor), fillOpacity)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal,
    Color fillColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_20(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal, Color.getCPtr(fillColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor,
    bool fillNormal
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_21(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor), fillNormal)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder,
    Color borderColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_22(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder, Color.getCPtr(borderColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted,
    bool drawBorder
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_23(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted, drawBorder)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor,
    bool fillRedacted
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_24(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor), fillRedacted)), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font,
    Color internalColor
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_25(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font), Color.getCPtr(internalColor))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Shortest Font form. Unlike the first family, no overload in this family takes only page,
  /// regions and a colour.
  /// </summary>
  public Redaction(
    Page page,
    System.Collections.Generic.IList<Quad> regions,
    Font font
  ) : this(ConstructorRetrieve(PDFLPINVOKE.new_Redaction__SWIG_26(Page.getCPtr(page), QuadVector.getCPtr(new QuadVector(regions)), Font.getCPtr(font))), default(Annotation.InternalConstruct)) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// The fill colour and opacity can be changed together only through this call. FillColor and
  /// FillOpacity below are read-only, and both values travel to native code in one call.
  /// </summary>
  public
  void
  SetFillColor
  (
    Color col,
    double opacity
  ) {
    PDFLPINVOKE.Redaction_SetFillColor(swigCPtr, Color.getCPtr(col), opacity);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  /// <summary>
  /// Called only from Dispose, with disposing true and a still-owned, non-zero handle; native code
  /// decides which children are released. A pending error thrown here stops Dispose before
  /// delete_Redaction.
  /// </summary>
  private
  void
  DisposeChildren
  (
  ) {
    PDFLPINVOKE.Redaction_DisposeChildren(swigCPtr);
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
  }

  public
  Color
  InternalColor
  {
    // The colour is passed as its native handle, so later changes to the Color wrapper are not
    // re-sent unless the property is assigned again.
    set {
      PDFLPINVOKE.Redaction_InternalColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      // The native getter's return value is not used; the Color comes from
      // SWIGObjectFactory.Retrieve on the next line. Nothing that also uses the factory may be
      // placed between these two lines. BorderColor, TextColor, FillColor and OverlayFont read
      // their values the same way.
      PDFLPINVOKE.Redaction_InternalColor_get(swigCPtr);
      Color ret = (Color) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  Color
  BorderColor
  {
    set {
      PDFLPINVOKE.Redaction_BorderColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      PDFLPINVOKE.Redaction_BorderColor_get(swigCPtr);
      Color ret = (Color) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  Color
  TextColor
  {
    set {
      PDFLPINVOKE.Redaction_TextColor_set(swigCPtr, Color.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      PDFLPINVOKE.Redaction_TextColor_get(swigCPtr);
      Color ret = (Color) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Read-only. To change the fill colour, call SetFillColor, which also takes the opacity.
  /// </summary>
  public
  Color
  FillColor
  {
    get {
      PDFLPINVOKE.Redaction_FillColor_get(swigCPtr);
      Color ret = (Color) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Read-only. After construction, SetFillColor is the only member of this class that sends an
  /// opacity to native code.
  /// </summary>
  public
  double
  FillOpacity
  {
    get {
      double ret = PDFLPINVOKE.Redaction_FillOpacity_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Passed to and from native code as a plain int. No range or sign check happens on this side, so
  /// the native side decides what numbering it follows.
  /// </summary>
  public
  int
  PageNo
  {
    set {
      PDFLPINVOKE.Redaction_PageNo_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      int ret = PDFLPINVOKE.Redaction_PageNo_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  System.Collections.Generic.IList<Quad>
  Quads
  {
    set {
      // A non-null list is copied element by element into a fresh QuadVector for the call. A null
      // list is forwarded as null, not as an empty vector, so the native setter receives whatever
      // QuadVector.getCPtr produces for null.
      PDFLPINVOKE.Redaction_Quads_set(swigCPtr, QuadVector.getCPtr(value == null ? null : new QuadVector(value)));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      IntPtr cPtr = PDFLPINVOKE.Redaction_Quads_get(swigCPtr);
      // A zero pointer from native code is reported as a null list rather than an empty one. The
      // pending-exception check still runs before null is returned.
      if (cPtr == IntPtr.Zero) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return null;
      } using(QuadVector ret = new QuadVector(cPtr, true)) {
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return new System.Collections.Generic.List<Quad>(ret);
      }
    }
  }

  public
  string
  OverlayText
  {
    // Forwarded to native code as given, with no null or empty-string check on this side.
    set {
      PDFLPINVOKE.Redaction_OverlayText_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      string ret = PDFLPINVOKE.Redaction_OverlayText_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  HorizontalAlignment
  Align
  {
    set {
      // Stored natively as an int. The getter casts the int back without validation, so an
      // unexpected native value comes back as an unnamed HorizontalAlignment value instead of
      // throwing.
      PDFLPINVOKE.Redaction_Align_set(swigCPtr, (int) value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      int ret = PDFLPINVOKE.Redaction_Align_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return (HorizontalAlignment) ret;
    }
  }

  public
  double
  FontSize
  {
    set {
      // No range check on this side; zero or negative sizes go straight to native code.
      PDFLPINVOKE.Redaction_FontSize_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      double ret = PDFLPINVOKE.Redaction_FontSize_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The constructors take a font either as a fontName string or as a Font object. This string
  /// property and OverlayFont are separate accessors, and no code in this class keeps them in step.
  /// </summary>
  public
  string
  FontFace
  {
    set {
      PDFLPINVOKE.Redaction_FontFace_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      string ret = PDFLPINVOKE.Redaction_FontFace_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// Passed through unchanged in both directions, with no null check on this side.
  /// </summary>
  public
  string
  Note
  {
    set {
      PDFLPINVOKE.Redaction_Note_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      string ret = PDFLPINVOKE.Redaction_Note_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// This and the four boolean properties after it (ScaleToFit, DrawBorder, FillNormal,
  /// FillRedacted) share their names with the constructor flags. Each one is a plain pass-through
  /// to its own native accessor.
  /// </summary>
  public
  bool
  Repeat
  {
    set {
      PDFLPINVOKE.Redaction_Repeat_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      bool ret = PDFLPINVOKE.Redaction_Repeat_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  bool
  ScaleToFit
  {
    set {
      PDFLPINVOKE.Redaction_ScaleToFit_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      bool ret = PDFLPINVOKE.Redaction_ScaleToFit_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  bool
  DrawBorder
  {
    set {
      PDFLPINVOKE.Redaction_DrawBorder_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      bool ret = PDFLPINVOKE.Redaction_DrawBorder_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// FillNormal and FillRedacted are independent here; setting one never touches the other or any
  /// fill colour.
  /// </summary>
  public
  bool
  FillNormal
  {
    set {
      PDFLPINVOKE.Redaction_FillNormal_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      bool ret = PDFLPINVOKE.Redaction_FillNormal_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public
  bool
  FillRedacted
  {
    set {
      PDFLPINVOKE.Redaction_FillRedacted_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      bool ret = PDFLPINVOKE.Redaction_FillRedacted_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  /// <summary>
  /// The setter passes the Font's native handle. The getter follows the same pattern as
  /// InternalColor, returning the next object from SWIGObjectFactory.Retrieve cast to Font, so a
  /// factory object of another type raises InvalidCastException before the pending-exception check
  /// runs.
  /// </summary>
  public
  Font
  OverlayFont
  {
    set {
      PDFLPINVOKE.Redaction_OverlayFont_set(swigCPtr, Font.getCPtr(value));
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    } get {
      PDFLPINVOKE.Redaction_OverlayFont_get(swigCPtr);
      Font ret = (Font) PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }
}

}
