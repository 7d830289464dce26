/*
 * An Element subtype for text content that gives access to its runs. NumberOfRuns reports how many
 * runs there are, and GetRun fetches one as a TextRun. Both this handle and the base handle refer
 * to the same native object, the base one through Text_SWIGUpcast. Each read checks
 * SWIGPendingException after its native call.
 */
namespace Dalrifen.PDFL {

public class Text : Element {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal Text(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.Text_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(Text obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  /// <summary>
  /// This level's delete call runs first. base.Dispose then follows inside the same lock, seeing
  /// swigCMemOwn already cleared.
  /// </summary>
  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_Text(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static Text ConstructorRetrieve(global::System.IntPtr ignored) {
    return (Text)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal Text(Text rhs, Element.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public int NumberOfRuns {
    get {
      int ret = PDFLPINVOKE.Text_NumberOfRuns_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public TextRun GetRun(int runIndex) {
    // The return value is not used; the TextRun is taken from SWIGObjectFactory.Retrieve
    // immediately afterward.
    PDFLPINVOKE.Text_GetRun(swigCPtr, runIndex);
    TextRun ret = (TextRun)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
    // This check runs after the retrieval and cast, so if the cast fails, its InvalidCastException
    // surfaces instead of the pending native error.
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    return ret;
  }

}

}
