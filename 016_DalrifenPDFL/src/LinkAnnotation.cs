/*
 * Wraps a native link annotation as an Annotation and exposes its contents, its destination and
 * its action. Contents passes a string in both directions. Destination and Action return wrapper
 * objects that are taken from PDFLPINVOKE's object factory after the native getter runs. Each
 * accessor throws any error the native side left pending.
 */
namespace Dalrifen.PDFL {

public class LinkAnnotation : Annotation {
  private global::System.Runtime.InteropServices.HandleRef swigCPtr;

  internal LinkAnnotation(global::System.IntPtr cPtr, bool cMemoryOwn) : base(PDFLPINVOKE.LinkAnnotation_SWIGUpcast(cPtr), cMemoryOwn) {
    swigCPtr = new global::System.Runtime.InteropServices.HandleRef(this, cPtr);
  }

  internal static global::System.Runtime.InteropServices.HandleRef getCPtr(LinkAnnotation obj) {
    return (obj == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : obj.swigCPtr;
  }

  public override void Dispose(bool disposing) {
    lock(this) {
      if (swigCPtr.Handle != global::System.IntPtr.Zero) {
        if (swigCMemOwn) {
          swigCMemOwn = false;
          PDFLPINVOKE.delete_LinkAnnotation(swigCPtr);
        }
        swigCPtr = new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero);
      }
      base.Dispose(disposing);
    }
  }

  internal static LinkAnnotation ConstructorRetrieve(global::System.IntPtr ignored) {
    return (LinkAnnotation)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
  }

  internal LinkAnnotation(LinkAnnotation rhs, Annotation.InternalConstruct signifier) : base(rhs, signifier) {
    swigCPtr = (rhs == null) ? new global::System.Runtime.InteropServices.HandleRef(null, global::System.IntPtr.Zero) : new global::System.Runtime.InteropServices.HandleRef(this, rhs.swigCPtr.Handle);
  }

  public string Contents {
    set {
      // The string goes straight to the native object and nothing is kept in .NET, so the getter
      // reads it back through a native call every time.
      PDFLPINVOKE.LinkAnnotation_Contents_set(swigCPtr, value);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    }
    get {
      string ret = PDFLPINVOKE.LinkAnnotation_Contents_get(swigCPtr);
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public ViewDestination Destination {
    get {
      // The getter's return value is not used; the ViewDestination comes from the object factory.
      // A factory object of another type throws InvalidCastException, and this happens before the
      // pending-error check.
      PDFLPINVOKE.LinkAnnotation_Destination_get(swigCPtr);
      ViewDestination ret = (ViewDestination)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

  public Action Action {
    get {
      PDFLPINVOKE.LinkAnnotation_Action_get(swigCPtr);
      Action ret = (Action)PDFLPINVOKE.SWIGObjectFactory.Retrieve();
      if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
      return ret;
    }
  }

}

}
