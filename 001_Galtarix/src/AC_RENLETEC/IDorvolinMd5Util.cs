/*
 * Declares a COM-visible dual interface with one string-to-string method, ToMD5.
 */
using System.Runtime.InteropServices;

namespace AC_RENLETEC
{
    [ComVisible(true)]
    [Guid("216D0EC8-B0E1-4745-914B-16BCB54C9E60")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDorvolinMd5Util
    {
        string ToMD5(string strInput);
    }
}
