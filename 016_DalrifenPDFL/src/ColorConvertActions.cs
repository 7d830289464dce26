/*
 * Holds a native color-conversion action record behind a .NET object and exposes its settings as
 * properties that read and write through PDFLPINVOKE. Every accessor passes swigCPtr to a native
 * entry point and then rethrows any exception the native side left pending, so native errors
 * surface as .NET exceptions right after the call. Enum-typed settings cross the boundary as int
 * and are cast back on read. Ownership of the native object is tracked by swigCMemOwn: only an
 * owning wrapper deletes it on Dispose or finalization. The public constructor takes over
 * ownership from an object obtained through SWIGObjectFactory.
 */
namespace Dalrifen.PDFL {
  public partial class ColorConvertActions : System.IDisposable {
    /// <summary>
    /// Pairs the native pointer with this wrapper so the wrapper stays reachable while a native
    /// call that receives it is running. Dispose replaces it with a zero handle, and that zero is
    /// what makes later Dispose calls do nothing.
    /// </summary>
    private global::System.Runtime.InteropServices.HandleRef swigCPtr;
    /// <summary>
    /// True only while this wrapper is responsible for deleting the native object. The internal
    /// transfer constructor moves it from another wrapper, and Dispose clears it before deleting.
    /// </summary>
    protected bool swigCMemOwn;

    /// <summary>
    /// Wraps an existing native pointer, and cMemoryOwn decides whether Dispose will delete it.
    /// Wrappers over storage held elsewhere pass false, as ColorConvertActionsVector's indexer does
    /// for its elements.
    /// </summary>
    internal ColorConvertActions(global::System.IntPtr cPtr, bool cMemoryOwn) {
      swigCMemOwn = cMemoryOwn;
      swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
    }

    /// <summary>
    /// Lets native calls accept a null wrapper: null maps to a zero handle instead of throwing, so
    /// the native side receives a null pointer.
    /// </summary>
    internal static global::System.Runtime.InteropServices.HandleRef getCPtr(ColorConvertActions obj) {
      return (obj == null) ?
          new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
    }

    /// <summary>
    /// Finalizer path: passing false skips DisposeChildren, so only the native delete (when owning)
    /// and the handle reset run.
    /// </summary>
    ~ColorConvertActions() {
      Dispose(false);
    }

    public void Dispose() {
      Dispose(true);
      global::System.GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Locking on the instance serializes concurrent Dispose calls on the same wrapper, so the
    /// delete runs at most once.
    /// </summary>
    public virtual void Dispose(bool disposing) {
      lock(this) {
        // A zero handle means already disposed or wrapping nothing, so a repeated Dispose falls
        // straight through.
        if(swigCPtr.Handle != global::System.IntPtr.Zero) {
          if (swigCMemOwn) {
            // DisposeChildren is a native call, so it runs only on the explicit path and always
            // before the delete.
            if (disposing) {
              DisposeChildren();
            }

            // Clearing the flag before the delete means that no later call on this wrapper can
            // delete the same native object a second time.
            swigCMemOwn = false;
            PDFLPINVOKE.delete_ColorConvertActions(swigCPtr);
          }
          // The handle is zeroed even for non-owning wrappers, so a disposed borrowed wrapper no
          // longer points at native storage it never freed.
          swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
        }
      }
    }

    /// <summary>
    /// Ignores its argument and returns whatever SWIGObjectFactory.Retrieve holds, cast to
    /// ColorConvertActions. An object of another type makes the cast throw InvalidCastException,
    /// while null passes through and reaches the transfer constructor as a null rhs.
    /// </summary>
    internal static ColorConvertActions ConstructorRetrieve(System.IntPtr ignored) {
      return (ColorConvertActions)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    }

    /// <summary>
    /// A marker type whose only job is to select the ownership-transfer constructor below, so it
    /// cannot be confused with the (IntPtr, bool) constructor.
    /// </summary>
    internal enum InternalConstruct {
      Signifier
    }

    /// <summary>
    /// Takes over rhs's native object: the new wrapper gets the same handle and ownership flag, and
    /// rhs loses ownership, so only one of the two will ever delete it. A null rhs yields an empty
    /// wrapper whose accessors pass a zero handle.
    /// </summary>
    internal ColorConvertActions(ColorConvertActions rhs, InternalConstruct signifier) {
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
    /// new_ColorConvertActions runs first as an argument, then ConstructorRetrieve fetches the
    /// object and the chained constructor moves its handle and ownership here. The retrieved object
    /// keeps the same handle but no longer owns it.
    /// </summary>
    public ColorConvertActions() : this(ConstructorRetrieve(PDFLPINVOKE.new_ColorConvertActions()), new ColorConvertActions.InternalConstruct()) {
      // This check runs only after the chained constructor has finished, so a pending native error
      // surfaces here rather than during the retrieval.
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// Reached only from Dispose(true), just before the native delete of this object.
    /// </summary>
    private void DisposeChildren() {
      PDFLPINVOKE.ColorConvertActions_DisposeChildren(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }

    /// <summary>
    /// Every property below has the same shape: one native call with swigCPtr, then a
    /// SWIGPendingException check, so a native error becomes a .NET exception before the value is
    /// used or returned. Enum values are sent as their int value.
    /// </summary>
    public ColorConvertObjAttrs MustMatchAllAttrs {
      set {
        PDFLPINVOKE.ColorConvertActions_MustMatchAllAttrs_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        // The native value is read first. If an exception is pending, that value is discarded and
        // the exception is thrown instead.
        int ret = PDFLPINVOKE.ColorConvertActions_MustMatchAllAttrs_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        // The cast does not check that ret is a defined member, so an int with no matching name
        // comes back as that raw number.
        return (ColorConvertObjAttrs)ret;
      } 
    }

    public ColorConvertObjAttrs MustMatchAnyAttrs {
      set {
        PDFLPINVOKE.ColorConvertActions_MustMatchAnyAttrs_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_MustMatchAnyAttrs_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (ColorConvertObjAttrs)ret;
      } 
    }

    public ColorConvertCSpaceType MustMatchAllCSAttrs {
      set {
        PDFLPINVOKE.ColorConvertActions_MustMatchAllCSAttrs_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_MustMatchAllCSAttrs_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (ColorConvertCSpaceType)ret;
      } 
    }

    public ColorConvertCSpaceType MustMatchAnyCSAttrs {
      set {
        PDFLPINVOKE.ColorConvertActions_MustMatchAnyCSAttrs_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_MustMatchAnyCSAttrs_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (ColorConvertCSpaceType)ret;
      } 
    }

    public RenderIntent IntentToMatch {
      set {
        PDFLPINVOKE.ColorConvertActions_IntentToMatch_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_IntentToMatch_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (RenderIntent)ret;
      } 
    }

    /// <summary>
    /// Min and Max are forwarded separately. Nothing here checks that Min is at most Max or that
    /// either value is non-negative.
    /// </summary>
    public double MinFontSizeMatch {
      set {
        PDFLPINVOKE.ColorConvertActions_MinFontSizeMatch_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        double ret = PDFLPINVOKE.ColorConvertActions_MinFontSizeMatch_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public double MaxFontSizeMatch {
      set {
        PDFLPINVOKE.ColorConvertActions_MaxFontSizeMatch_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        double ret = PDFLPINVOKE.ColorConvertActions_MaxFontSizeMatch_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public ColorConvertActionType Action {
      set {
        PDFLPINVOKE.ColorConvertActions_Action_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_Action_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (ColorConvertActionType)ret;
      } 
    }

    public RenderIntent ConvertIntent {
      set {
        PDFLPINVOKE.ColorConvertActions_ConvertIntent_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_ConvertIntent_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (RenderIntent)ret;
      } 
    }

    /// <summary>
    /// ColorProfile is sent as int like the other enums, and the getter casts the native int back
    /// the same way.
    /// </summary>
    public ColorProfile ConvertProfile {
      set {
        PDFLPINVOKE.ColorConvertActions_ConvertProfile_set(swigCPtr, (int)value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        int ret = PDFLPINVOKE.ColorConvertActions_ConvertProfile_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return (ColorProfile)ret;
      } 
    }

    /// <summary>
    /// Booleans pass through unchanged, and their marshalling is governed by the PDFLPINVOKE
    /// declarations.
    /// </summary>
    public bool EmbedColorProfile {
      set {
        PDFLPINVOKE.ColorConvertActions_EmbedColorProfile_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_EmbedColorProfile_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool PreserveBlack {
      set {
        PDFLPINVOKE.ColorConvertActions_PreserveBlack_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_PreserveBlack_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool PromoteGrayToCMYK {
      set {
        PDFLPINVOKE.ColorConvertActions_PromoteGrayToCMYK_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_PromoteGrayToCMYK_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool UseBlackPointCompensation {
      set {
        PDFLPINVOKE.ColorConvertActions_UseBlackPointCompensation_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_UseBlackPointCompensation_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    /// <summary>
    /// Strings go to and come back from the native calls as they are, with no trimming or
    /// validation in this wrapper.
    /// </summary>
    public string ColorantName {
      set {
        PDFLPINVOKE.ColorConvertActions_ColorantName_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        string ret = PDFLPINVOKE.ColorConvertActions_ColorantName_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public string InkAlias {
      set {
        PDFLPINVOKE.ColorConvertActions_InkAlias_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        string ret = PDFLPINVOKE.ColorConvertActions_InkAlias_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool IsProcessColor {
      set {
        PDFLPINVOKE.ColorConvertActions_IsProcessColor_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_IsProcessColor_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool PreserveCMYKPrimaries {
      set {
        PDFLPINVOKE.ColorConvertActions_PreserveCMYKPrimaries_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_PreserveCMYKPrimaries_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public bool IsInkAction {
      set {
        PDFLPINVOKE.ColorConvertActions_IsInkAction_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        bool ret = PDFLPINVOKE.ColorConvertActions_IsInkAction_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

    public string ConvertProfilePath {
      set {
        PDFLPINVOKE.ColorConvertActions_ConvertProfilePath_set(swigCPtr, value);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      }
      get {
        string ret = PDFLPINVOKE.ColorConvertActions_ConvertProfilePath_get(swigCPtr);
        if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
        return ret;
      } 
    }

  }

}
