// Stand-in for the hosting platform's licence service (a licence server, reached over SOAP, that
// part 043's proxy relays to). It keeps the clients that ping it and the licence names that are
// set, answers its server information, and always refuses a licence: feature, shared features
// and volume.
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService;

namespace Galtarix.Licensing.StandIn
{
    /// <summary>
    /// One shared instance serves every call, and WCF runs those calls one at a time, so the two
    /// dictionaries need no lock. Each licence request ends in a FaultException.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single)]
    public class LicenseServerService : ILicenseServerService
    {
        private readonly Dictionary<long, string> clients = new Dictionary<long, string>();
        private readonly Dictionary<int, string> licenseNames = new Dictionary<int, string>();

        public void Ping(string sessionId, string host, string debugName, long licenseServerKey)
        {
            Console.WriteLine("Ping {0}: {1} {2} key {3}", sessionId, host, debugName, licenseServerKey);
            this.clients[licenseServerKey] = host;
        }

        public void ClientDispose(string sessionId, string host, string debugName, long licenseServerKey)
        {
            Console.WriteLine("ClientDispose {0}: {1} {2} key {3}", sessionId, host, debugName, licenseServerKey);
            this.clients.Remove(licenseServerKey);
        }

        public LicenseServerInfo GetServerInfo(string sessionId, bool checkServerAvailability)
        {
            Console.WriteLine("GetServerInfo {0}", sessionId);
            // Hosts lists a host once, even when several keys ping from it.
            return new LicenseServerInfo
            {
                ServerDate = DateTime.Now,
                LicensesInformation = new LicenseClientInfo[0],
                LicenseNames = new Dictionary<int, string>(this.licenseNames),
                Hosts = this.clients.Values.Distinct().ToArray(),
            };
        }

        public void SetLicenseName(string sessionId, int licenseId, string name)
        {
            Console.WriteLine("SetLicenseName {0}: {1} = {2}", sessionId, licenseId, name);
            this.licenseNames[licenseId] = name;
        }

        public LicenseServerDetails RequestFeatureLicense(string sessionId, string host, string debugName, int licenseId, int challenge, long licenseServerKey)
        {
            throw Refused("feature licence", licenseId, host, debugName);
        }

        public SharedLicenseDetails RequestSharedFeatureLicenses(string sessionId, string host, string debugName, int licenseId, long unitsRequested, int challenge, long licenseServerKey)
        {
            throw Refused("shared feature licences", licenseId, host, debugName);
        }

        public VolumeLicenseRolloverDetails UseVolumeLicenseWithRollover(string sessionId, string host, string debugName, int licenseId, long units, int challenge, long licenseServerKey, long transactionId, string cachedVolumeData)
        {
            throw Refused("volume licence", licenseId, host, debugName);
        }

        public void ReleaseFeatureLicense(string sessionId, string host, string debugName, int licenseId, long licenseServerKey)
        {
            throw Refused("feature licence to release", licenseId, host, debugName);
        }

        private static FaultException Refused(string what, int licenseId, string host, string debugName)
        {
            var message = string.Format("No {0} {1} for {2} ({3}).", what, licenseId, host, debugName);
            Console.WriteLine("Refused: " + message);
            return new FaultException(message);
        }
    }
}
