/*
 * Wraps native object pointers in managed wrapper types and hands them over through a single slot.
 * Each Create method builds one wrapper of a fixed type from a pointer and an ownership flag, then
 * stores it in pendingObject, a static field they all share. Retrieve then returns that wrapper
 * and empties the slot. A Create call must come before Retrieve for its object to be delivered. If
 * two Create calls happen first, the later wrapper replaces the earlier one, and the earlier one
 * is never returned.
 */
namespace Dalrifen.PDFL {

partial class PDFLPINVOKE {

  public partial class SWIGObjectFactory {

    /// <summary>
    /// The bool parameter is marshalled as a one-byte value (UnmanagedType.I1) rather than the
    /// default four-byte Win32 BOOL, so the caller must pass a single byte. The pointer and flag go
    /// to the TextRun constructor unchanged, and nothing here checks for a zero pointer. Every
    /// factory below follows this same pattern with its own wrapper type.
    /// </summary>
    static void CreateTextRunObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new TextRun(obj, owned);
    }

    static void CreateTextStateObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new TextState(obj, owned);
    }

    static void CreateURIActionObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new URIAction(obj, owned);
    }

    static void CreateUnderlineAnnotationObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new UnderlineAnnotation(obj, owned);
    }

    static void CreateViewDestinationObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new ViewDestination(obj, owned);
    }

    static void CreateWatermarkParamsObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WatermarkParams(obj, owned);
    }

    static void CreateWatermarkTextParamsObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WatermarkTextParams(obj, owned);
    }

    static void CreateWebConvertInfoObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WebConvertInfo(obj, owned);
    }

    static void CreateWebToPDFConvertParamsObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WebToPDFConvertParams(obj, owned);
    }

    static void CreateWordObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new Word(obj, owned);
    }

    static void CreateWordFinderObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WordFinder(obj, owned);
    }

    static void CreateWordProcObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WordProc(obj, owned);
    }

    static void CreateXPSConvertParamsObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new XPSConvertParams(obj, owned);
    }

    static void CreateFormsExtensionVersionRecObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new FormsExtensionVersionRec(obj, owned);
    }

    static void CreateJavaStreamFileObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new JavaStreamFile(obj, owned);
    }

    static void CreateOutputNozzleObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new OutputNozzle(obj, owned);
    }

    static void CreateDocTextFinderConfigObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new DocTextFinderConfig(obj, owned);
    }

    static void CreatePageRangeObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new PageRange(obj, owned);
    }

    static void CreateWordFinderConfigObject(global::System.IntPtr obj, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.I1)] bool owned) {
      pendingObject = new WordFinderConfig(obj, owned);
    }

    /// <summary>
    /// Returns the wrapper left by the most recent Create call, or null when no Create call has
    /// stored one since the last Retrieve.
    /// </summary>
    public static object Retrieve() {
      object ret = null;
      // The null check only keeps an empty slot from being reassigned; the result would be null
      // either way.
      if (pendingObject != null) {
        ret = pendingObject;
        // Clearing the slot means each wrapper is returned only once, so a second Retrieve without
        // a new Create returns null rather than the same object again.
        pendingObject = null;
      }
      // The result is typed as object, so the caller must cast it to the wrapper type it expects
      // from the Create call that ran.
      return ret;
    }
  }

}

}
