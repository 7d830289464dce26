/*
 * Declares the callback signature for object factories: a native object pointer plus an ownership
 * flag marshalled as one byte.
 */
namespace Dalrifen.PDFL {
  internal partial class PDFLPINVOKE {
    public partial class SWIGObjectFactory {
      public SWIGObjectFactory() {
      }

      public delegate void SWIGObjectFactoryDelegate(System.IntPtr obj, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I1)] bool owned);
    }
  }

}
