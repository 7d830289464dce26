/*
 * Acts as a client for a remote license server: each method forwards its arguments unchanged to
 * the matching ILicenseServerService operation through ClientBase's Channel and returns whatever
 * the service replies. Calls are synchronous, so each one blocks until the server answers or the
 * binding times out. The constructors only choose how the endpoint is found: by configuration name
 * or from an explicit binding and address.
 */
namespace Galtarix.Licensing
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    public class LicenseServerClient : System.ServiceModel.ClientBase<ILicenseServerService>, ILicenseServerService
    {
        
        /// <summary>
        /// Uses the single endpoint that application configuration declares for the
        /// ILicenseServerService contract.
        /// </summary>
        public LicenseServerClient()
        {
        }
        
        public LicenseServerClient(string endpointConfigurationName) : 
                base(endpointConfigurationName)
        {
        }
        
        /// <summary>
        /// The binding still comes from the named configuration entry; only the address is
        /// replaced.
        /// </summary>
        public LicenseServerClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        public LicenseServerClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress)
        {
        }
        
        /// <summary>
        /// Needs no configuration file, since the binding and address are supplied directly.
        /// </summary>
        public LicenseServerClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }
        
        public void SetLicenseName(string sessionId, int licenseId, string name)
        {
            // A service fault or a communication failure is raised here as an exception on the
            // calling thread, and the same holds for every forwarding method below.
            base.Channel.SetLicenseName(sessionId, licenseId, name);
        }
        
        public void ReleaseFeatureLicense(string sessionId, string host, string debugName, int licenseId, long licenseServerKey)
        {
            base.Channel.ReleaseFeatureLicense(sessionId, host, debugName, licenseId, licenseServerKey);
        }
        
        public void Ping(string sessionId, string host, string debugName, long licenseServerKey)
        {
            base.Channel.Ping(sessionId, host, debugName, licenseServerKey);
        }
        
        public void ClientDispose(string sessionId, string host, string debugName, long licenseServerKey)
        {
            base.Channel.ClientDispose(sessionId, host, debugName, licenseServerKey);
        }
        
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseServerDetails RequestFeatureLicense(string sessionId, string host, string debugName, int licenseId, int challenge, long licenseServerKey)
        {
            return base.Channel.RequestFeatureLicense(sessionId, host, debugName, licenseId, challenge, licenseServerKey);
        }
        
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.SharedLicenseDetails RequestSharedFeatureLicenses(string sessionId, string host, string debugName, int licenseId, long unitsRequested, int challenge, long licenseServerKey)
        {
            return base.Channel.RequestSharedFeatureLicenses(sessionId, host, debugName, licenseId, unitsRequested, challenge, licenseServerKey);
        }
        
        /// <summary>
        /// Passes transactionId and cachedVolumeData through untouched, so any pairing between
        /// calls is left to the caller and the server.
        /// </summary>
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.VolumeLicenseRolloverDetails UseVolumeLicenseWithRollover(string sessionId, string host, string debugName, int licenseId, long units, int challenge, long licenseServerKey, long transactionId, string cachedVolumeData)
        {
            return base.Channel.UseVolumeLicenseWithRollover(sessionId, host, debugName, licenseId, units, challenge, licenseServerKey, transactionId, cachedVolumeData);
        }
        
        public Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService.LicenseServerInfo GetServerInfo(string sessionId, bool checkServerAvailability)
        {
            // The boolean is handed straight to the server; this client does not check
            // availability itself.
            return base.Channel.GetServerInfo(sessionId, checkServerAvailability);
        }
    }
}
