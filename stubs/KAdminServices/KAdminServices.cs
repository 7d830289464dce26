// Stand-in for the licensing administration library KAdminServices (native, not available). It
// reports no licence and refuses every activation, deactivation, registration and demo mode.
namespace Galtarix.GaltarixLicensing.KLC
{
    /// <summary>
    /// The licensing administration calls. This stand-in holds no licence: no version, not an OEM
    /// installation, and every request that would change the licence is refused.
    /// </summary>
    public static class KAdminServices
    {
        /// <summary>The request was refused by the licensing service.</summary>
        public const int KLC_REFUSED = 1;

        /// <summary>There is no licence to act on.</summary>
        public const int KLC_NO_LICENSE = 3;

        /// <summary>The version of the licensed product; empty, since there is no licence.</summary>
        public static string GetVersionInfo()
        {
            return string.Empty;
        }

        public static OEMState GetOEMState()
        {
            return OEMState.NotOEM;
        }

        /// <summary>Whether a licence is installed; never.</summary>
        public static bool IsLicensed()
        {
            return false;
        }

        /// <summary>Asks the licensing service to activate a licence: refused.</summary>
        public static int ActivateLicense(string userName, string company, string email, string partNumber, string serialNumber, string productCode)
        {
            return KLC_REFUSED;
        }

        /// <summary>Asks to deactivate the installed licence: there is none.</summary>
        public static int DeactivateLicense()
        {
            return KLC_NO_LICENSE;
        }

        /// <summary>Asks to register the OEM installation under a name and code: refused.</summary>
        public static int RegisterOEM(string registrationName, string registrationCode)
        {
            return KLC_REFUSED;
        }

        /// <summary>Asks the licensing service to allow the demo mode: refused.</summary>
        public static int RequestDemoMode()
        {
            return KLC_REFUSED;
        }
    }
}
