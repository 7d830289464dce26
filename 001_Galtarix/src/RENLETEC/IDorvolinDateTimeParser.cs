/*
 * Declares a COM-visible dual interface whose TryParse returns a DateTime and reports success
 * through an out flag.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC
{
    [ComVisible(true)]
    [Guid("4B45AE63-6DDD-4D7A-88AA-616A95320DCA")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IDorvolinDateTimeParser
    {
        DateTime TryParse(string strDateTimeValue, out bool bSuccess);
    }
}
