/*
 * Names license states as sequential values, from Inactive at 0 through UNKNOWN.
 */
using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public enum TheLicenseState
    {
        Inactive,
        New,
        GracePeriod,
        ExpiredGrace,
        Activated,
        Deactivated,
        Removed,
        Error,
        HVRS,
        Capture,        
        OEM,
        UNKNOWN
    }
}
