using System;
using System.Configuration;
using System.Collections.ObjectModel;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using ACLicInf;
using Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService;
using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server.Constants;

namespace Galtarix.Licensing.TotalAgility.Proxy.WcfServices
{
    /// <summary>
    /// The licence proxy: answers the licence server's service (over WCF, and its legacy form over
    /// Remoting) for the product's licence clients
    /// and relays their licence requests to the hosting platform's licence service. The settings
    /// come from toaconfig.xml: licServiceURI is the address of the platform's service, hostname
    /// the session id under which this proxy calls it, cacheSync how often the platform is pinged.
    /// Each client that connects is kept in a ConnectionRegistry under its licence server key; one
    /// left idle past its alive time (appSettings ConnectionAliveMaxTimeSec) is dropped.
    /// Every address of the configured endpoint reaches this service.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class LicTotalAgilityProxyService : MarshalByRefObject, ISALicInterface, ILicInterface
    {
        private static readonly Logger Logger = Logger.GetAssemblyLogger<LicTotalAgilityProxyService>();
        private static readonly Random Challenges = new Random();

        private readonly Guid bootGuid = Guid.NewGuid();
        private readonly ConnectionRegistry connections;
        private readonly LicenseServerSession session;

        public LicTotalAgilityProxyService()
        {
            var configuration = new ServiceConfiguration();
            var pollInterval = configuration.GetPollInterval();
            this.connections = new ConnectionRegistry(Setting("ConnectionCleanupPeriodSec", 60), Setting("ConnectionAliveMaxTimeSec", 1200));
            this.session = new LicenseServerSession(pollInterval, Math.Max(1, (int)pollInterval.TotalSeconds), configuration.GetAccessKey(), configuration.GetHostName());
        }

        /// <summary>The proxy lives as long as its host keeps it marshalled.</summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void Stop()
        {
            this.connections.Dispose();
            this.session.Dispose();
        }

        /// <summary>Pings the platform's licence service; answers this proxy's boot guid.</summary>
        public Guid Ping()
        {
            this.session.ForceRefresh();
            return this.bootGuid;
        }

        public void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, ref SALicSrvExceptionWcf ex)
        {
            ex = Wcf(this.Open(strHost, strName, ref lLicServerKey, ref oBootGuid));
        }

        public void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
            ref object oReturn, ref object[] oRefArgArray, ref SALicSrvExceptionWcf ex)
        {
            ex = Wcf(this.Run(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn, ref oRefArgArray));
        }

        public void GetLicenseInfo(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
            ref object oReturn, ref object[] oRefArgArray, ref SALicenseInfo licInfo, ref SALicSrvExceptionWcf ex)
        {
            ex = Wcf(this.Unsupported());
        }

        public object Execute2(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, DateTime clientDate,
            LicOperationEnum eOperation, bool bDisposeConnection, object[] oArgArray, ref object[] oRefArgArray)
        {
            throw new FaultException<SALicSrvExceptionWcf>(Wcf(this.Unsupported()));
        }

        /// <summary>The legacy (Remoting) form: the refusal comes back serialized, null on success.</summary>
        public byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid)
        {
            return Serialized(this.Open(strHost, strName, ref lLicServerKey, ref oBootGuid));
        }

        public byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
        {
            return Serialized(this.Run(lLicServerKey, oBootGuid, eOperation, oArgArray, ref oReturn, ref oRefArgArray));
        }

        private static SALicSrvExceptionWcf Wcf(SALicSrvException refusal)
        {
            return refusal == null ? null : new SALicSrvExceptionWcf(refusal);
        }

        private static byte[] Serialized(SALicSrvException refusal)
        {
            return refusal == null ? null : SALicObjectSerializer.SerializeObject(refusal);
        }

        /// <summary>
        /// Keeps the client under a new licence server key and makes it known to the platform.
        /// </summary>
        private SALicSrvException Open(string host, string name, ref long lLicServerKey, ref Guid oBootGuid)
        {
            long key = -1;
            try
            {
                key = this.connections.Add(new ConnectionEntry(host, name));
                this.session.Call((client, sessionId) => { client.Ping(sessionId, host, name, key); return key; });
                lLicServerKey = key;
                oBootGuid = this.bootGuid;
                return null;
            }
            catch (Exception e)
            {
                this.connections.Remove(key);
                return this.Refusal(e, SALicErrorCodes.ServerInvalidConnection);
            }
        }

        private SALicSrvException Run(long key, Guid boot, LicOperationEnum operation, object[] args, ref object result, ref object[] refArgs)
        {
            try
            {
                result = this.Execute(key, boot, operation, args, ref refArgs);
                return null;
            }
            catch (Exception e)
            {
                return this.Refusal(e, SALicErrorCodes.NoLicense);
            }
        }

        private SALicSrvException Unsupported()
        {
            return new SALicSrvException(this, (int)SALicErrorCodes.ClientBadOp, SALicClientErrResponseEnum.Throw);
        }

        private object Execute(long key, Guid boot, LicOperationEnum operation, object[] args, ref object[] refArgs)
        {
            var entry = boot == this.bootGuid ? this.connections.Get(key) : null;
            if (entry == null)
            {
                throw new SALicSrvException(this, (int)SALicErrorCodes.ServerInvalidConnection, SALicClientErrResponseEnum.Reconnect);
            }

            string host = entry.GetHost(), name = entry.GetName();
            int challenge;
            lock (Challenges)
            {
                challenge = Challenges.Next();
            }

            Logger.LogVerbose("{0} for {1}", operation, entry);
            switch (operation)
            {
                case LicOperationEnum.HasLicense:
                    var info = this.session.Call((client, sessionId) => client.GetServerInfo(sessionId, false));
                    return info.LicensesInformation != null && info.LicensesInformation.Any(l => l.Id == (int)args[0]);

                case LicOperationEnum.UseLicense:
                    this.Check(this.session.Call((client, sessionId) => client.RequestFeatureLicense(sessionId, host, name, (int)args[0], challenge, key)), challenge, key);
                    refArgs = new object[] { 0 };
                    return null;

                case LicOperationEnum.RelinquishLicense:
                    return this.session.Call((client, sessionId) => { client.ReleaseFeatureLicense(sessionId, host, name, (int)args[0], key); return (object)null; });

                case LicOperationEnum.UseVolumeLicenseDetailed:
                    var shared = this.session.Call((client, sessionId) => client.RequestSharedFeatureLicenses(sessionId, host, name, (int)args[0], (int)args[1], challenge, key));
                    this.Check(shared.LicenseServerDetail, challenge, key);
                    refArgs = new object[] { 0, (int)args[1], (int)shared.SharedLicenseCount };
                    return shared.ReserveId;

                case LicOperationEnum.GetLicenseEquivalencyID3:
                    var volume = this.session.Call((client, sessionId) => client.UseVolumeLicenseWithRollover(sessionId, host, name, (int)args[0], (int)args[1], challenge, key, 0, null));
                    this.Check(volume.LicenseServerDetail, challenge, key);
                    refArgs = new object[] { (int)args[1], (int)volume.VolumeLicenseCount, 0 };
                    return volume.RolloverId;

                case LicOperationEnum.SetLicenseName:
                    return this.session.Call((client, sessionId) => { client.SetLicenseName(sessionId, (int)args[0], (string)args[1]); return (object)null; });

                case LicOperationEnum.RelinquishSession:
                    this.connections.Remove(key);
                    return this.session.Call((client, sessionId) => { client.ClientDispose(sessionId, host, name, key); return (object)null; });

                default:
                    throw this.Unsupported();
            }
        }

        /// <summary>A licence is granted only with this request's challenge and the client's key.</summary>
        private void Check(LicenseServerDetails details, int challenge, long key)
        {
            if (details == null || details.Challenge != challenge || details.LicenseServerKey != key)
            {
                throw new SALicSrvException(this, (int)SALicErrorCodes.ClientChallenge, SALicClientErrResponseEnum.Throw);
            }
        }

        /// <summary>
        /// The refusal for the client: a licence server error as it stands; the platform's refusal
        /// (a fault) or a bad request as the given error; the platform out of reach as a server
        /// communication error that sends the client on to its next server.
        /// </summary>
        private SALicSrvException Refusal(Exception e, SALicErrorCodes refused)
        {
            Logger.LogWarning("Request refused: {0}", e.Message);
            var licenceError = e as SALicSrvException;
            if (licenceError != null)
            {
                return licenceError;
            }

            return e is FaultException || e is ArgumentException || e is InvalidCastException || e is IndexOutOfRangeException
                ? new SALicSrvException(this, (int)refused, SALicClientErrResponseEnum.Throw, e.Message)
                : new SALicSrvException(this, (int)SALicErrorCodes.ServerComErr, SALicClientErrResponseEnum.RetryNextServer, e.Message);
        }

        private static int Setting(string name, int defaultValue)
        {
            int value;
            return int.TryParse(ConfigurationManager.AppSettings[name], out value) && value > 0 ? value : defaultValue;
        }
    }

    /// <summary>
    /// Lets each endpoint of the service take requests for any address under it (what
    /// AddressFilterMode.Any does, which Mono's WCF does not apply). The .config names it as the
    /// service behavior extension anyAddress.
    /// </summary>
    public sealed class AnyAddressBehavior : BehaviorExtensionElement, IServiceBehavior
    {
        public override Type BehaviorType
        {
            get { return typeof(AnyAddressBehavior); }
        }

        public void ApplyDispatchBehavior(ServiceDescription serviceDescription, ServiceHostBase serviceHostBase)
        {
            foreach (var endpoint in serviceHostBase.ChannelDispatchers.OfType<ChannelDispatcher>().SelectMany(d => d.Endpoints))
            {
                endpoint.AddressFilter = new MatchAllMessageFilter();
            }
        }

        public void AddBindingParameters(ServiceDescription serviceDescription, ServiceHostBase serviceHostBase, Collection<ServiceEndpoint> endpoints, BindingParameterCollection bindingParameters)
        {
        }

        public void Validate(ServiceDescription serviceDescription, ServiceHostBase serviceHostBase)
        {
        }

        protected override object CreateBehavior()
        {
            return new AnyAddressBehavior();
        }
    }
}
