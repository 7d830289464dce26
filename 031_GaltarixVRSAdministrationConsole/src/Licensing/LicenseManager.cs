using Galtarix.GaltarixLicensing.KLC;

namespace Galtarix.VRS.Administration.Console.Licensing
{
    /// <summary>
    /// Hands the licence requests of the licensing and registration panels to the licensing
    /// administration library. Each call returns the library's status code, 0 for success.
    /// </summary>
    public class LicenseManager
    {
        public int Activate(string userName, string company, string email, string partNumber, string serialNumber, string productCode)
        {
            return KAdminServices.ActivateLicense(userName, company, email, partNumber, serialNumber, productCode);
        }

        public int Deactivate()
        {
            return KAdminServices.DeactivateLicense();
        }

        public int RegisterOEM(string registrationName, string registrationCode)
        {
            return KAdminServices.RegisterOEM(registrationName, registrationCode);
        }

        public int RequestDemoMode()
        {
            return KAdminServices.RequestDemoMode();
        }
    }
}
