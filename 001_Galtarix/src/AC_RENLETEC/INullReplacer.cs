/*
 * Declares a COM-visible dual interface with a string-to-string pair, ReplaceNulls and
 * RestoreNulls.
 */
using System.Runtime.InteropServices;

namespace Galtarix.AC_RENLETEC
{
    [ComVisible(true)]
    [Guid("91866774-70E3-481c-B2FB-952477F1B38A")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface INullReplacer
    {
        string ReplaceNulls(string strInput);
        string RestoreNulls(string strInput);
    }
}
