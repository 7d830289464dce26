using Galtarix.Licensing.Activation.LicenseTypes;

namespace Galtarix.Licensing.SharedData
{
    /// <summary>
    /// Licensing information for a Capture Professional tenant
    /// </summary>
    public class TenantLicenseAllocation
    {
        /// <summary>
        /// Stays null until Data is set; every getter below dereferences it and throws
        /// NullReferenceException before that.
        /// </summary>
        private LicenseActivationData _data;

        /// <summary>
        /// Sets the data for Capture Professional tenant licensing
        /// </summary>
        internal LicenseActivationData Data
        {
            // Write-only so callers outside the assembly can read fields through the getters but
            // never replace the data.
            set { _data = value; }
        }

        /// <summary>
        /// Return the serial number of the license
        /// </summary>
        /// <returns>License serial number</returns>
        public string GetSerialNumber()
        {
            return _data.SerialNumber;
        }

        /// <summary>
        /// Return the deployment type, such as kapp, multi-tenant
        /// </summary>
        /// <returns>Deployment type</returns>
        public string GetDeploymentType()
        {
            return _data.DeploymentType;
        }

        /// <summary>
        /// Return the tenant code
        /// </summary>
        /// <returns>Tenant code</returns>
        public string GetTenantCode()
        {
            return _data.TenantCode;
        }
    }
}
