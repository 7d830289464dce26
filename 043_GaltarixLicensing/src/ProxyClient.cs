using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Configuration;
using System.Threading;
using Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService;
using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;

namespace Galtarix.Licensing
{
    public partial class LicenseServerSession : IDisposable
    {
        private static readonly Logger Logger = Logger.GetAssemblyLogger<LicenseServerSession>();
        private readonly ReaderWriterLockSlim _locker = new ReaderWriterLockSlim();
        private readonly int _maxAliveTimeSec;
        private TimeSpan _retrySpan;
        private string _sessionId;
        private LicenseServerClient _service;
        private bool _disposed;
        private DateTime _lastPinged = DateTime.MinValue;

        public LicenseServerSession(TimeSpan retrySpan, int maxAliveTimeSec, string serviceUrl, string sessionId)
        {
            if (maxAliveTimeSec <= 0)
            {
                throw new ArgumentException("Argument is invalid or empty.");
            }

            if (string.IsNullOrEmpty(serviceUrl))
            {
                throw new ArgumentException("Argument is null or empty");
            }
            
            if (string.IsNullOrEmpty(sessionId))
            {
                throw new ArgumentException("Argument is null or empty");
            }

            _sessionId = sessionId;
            Logger.LogVerbose("LicenseServerServiceSession started. SessionId {0}", _sessionId);
            
            _retrySpan = retrySpan;
            Logger.LogVerbose("LicenseServerServiceSession retrySpan {0}s.", retrySpan.TotalSeconds);
            
            _maxAliveTimeSec = maxAliveTimeSec;
            Logger.LogVerbose("LicenseServerServiceSession maxAliveTimeSec {0}s.", maxAliveTimeSec);
            
            _service = CreateServiceClient(serviceUrl);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public void ForceRefresh()
        {
            using (Logger.StartNewActivity("LicenseServerServiceSession.ClientDispose"))
            {
                CheckServiceAlivness(true);
            }
        }

        public void RefreshServerInfo(string serviceUrl, string sessionId)
        {
            using (Logger.StartNewActivity("LicenseServerServiceSession.SetServiceUrl"))
            {
                Logger.LogVerbose("Changing LicenseServerServiceSession.serviceUrl to {0}, sessionId to {1}", serviceUrl, sessionId);
                try
                {
                    var newService = CreateServiceClient(serviceUrl);
                    
                    newService.GetServerInfo(sessionId, false);
                }
                catch (Exception ex)
                {
                    Logger.LogError("LicenseServerServiceSession.SetServiceUrl failed with exception: {0}", ex.ToString());
                    throw;
                }
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    if (_locker != null)
                    {
                        _locker.Dispose();
                    }
                }
                _disposed = true;
            }
        }

        private LicenseServerClient CreateServiceClient(string serviceUrl)
        {
            using (Logger.StartNewActivity("LicenseServerServiceSession.CreateServiceClient"))
            {
                var uri = new Uri(serviceUrl);
                var uriScheme = uri.Scheme;
                var securityMode = BasicHttpSecurityMode.None;
                if (uriScheme == Uri.UriSchemeHttps)
                {
                    securityMode = BasicHttpSecurityMode.Transport;
                }
                else if (uriScheme == Uri.UriSchemeHttp)
                {
                    securityMode = BasicHttpSecurityMode.TransportCredentialOnly;
                }
                else
                {
                    throw new NotSupportedException("Unsupported protocol for the service");
                }

                var bindingSection = (BindingsSection)System.Configuration.ConfigurationManager.GetSection("system.serviceModel/bindings");
                BasicHttpBinding binding;

                if (bindingSection != null && bindingSection.BasicHttpBinding.ContainsKey("BasicHttpBinding_ILicenseServerService"))
                {
                    binding = new BasicHttpBinding("BasicHttpBinding_ILicenseServerService");
                }
                else
                {
                    binding = new BasicHttpBinding
                                  {
                                      MaxReceivedMessageSize = int.MaxValue
                                  };
                }

                binding.Security.Mode = securityMode;

                Logger.LogVerbose("Creating LicenseServerClient on {0}", serviceUrl);

                var result = new LicenseServerClient(binding, new EndpointAddress(uri));
                return result;
            }
        }

        private void CloseService()
        {
            using (Logger.StartNewActivity("LicenseServerServiceSession.CloseService"))
            {
                try
                {
                    if (_service != null)
                    {
                        _service.Close();
                        _service = null;
                    }
                }
                catch (Exception ex)
                {
                    Logger.LogWarning("LicenseServerServiceSession.CloseService exception: {0}", ex.ToString());
                }
            }
        }

        /// <summary>
        /// Makes one call to the licence service with this session's id, after checking that the
        /// service is alive when it has not been pinged for the maximum alive time.
        /// </summary>
        internal T Call<T>(Func<LicenseServerClient, string, T> call)
        {
            CheckServiceAlivness();
            _locker.EnterReadLock();
            try
            {
                return call(_service, _sessionId);
            }
            finally
            {
                _locker.ExitReadLock();
            }
        }

        /// <summary>
        /// Asks the licence service for its information (checking its availability when forced).
        /// A client that fails is closed and made anew on the same address, and the request is
        /// tried once more after the retry span.
        /// </summary>
        private void CheckServiceAlivness(bool force)
        {
            _locker.EnterWriteLock();
            try
            {
                try
                {
                    _service.GetServerInfo(_sessionId, force);
                }
                catch (CommunicationException ex)
                {
                    Logger.LogWarning("LicenseServerServiceSession.CheckServiceAlivness failed, retry in {0}s: {1}", _retrySpan.TotalSeconds, ex.Message);
                    var serviceUrl = _service.Endpoint.Address.Uri.ToString();
                    CloseService();
                    Thread.Sleep(_retrySpan);
                    _service = CreateServiceClient(serviceUrl);
                    _service.GetServerInfo(_sessionId, force);
                }

                _lastPinged = DateTime.Now;
            }
            finally
            {
                _locker.ExitWriteLock();
            }
        }

        private void CheckServiceAlivness()
        {
            using (Logger.StartNewActivity("LicenseServerServiceSession.CheckServiceAlivness"))
            {
                if ((DateTime.Now - _lastPinged).TotalSeconds >= _maxAliveTimeSec)
                {
                    Logger.LogVerbose("LicenseServerServiceSession.CheckServiceAlivness. {0}s since last ping is more or equal to max alive time. Ping the service.", _maxAliveTimeSec);
                    
                    CheckServiceAlivness(false);
                }
            }
        }
    }
}
namespace Galtarix.Licensing.TotalAgility.Proxy.TALicenseServerService
{
    [Serializable]
    [DataContract(Name = "LicenseServerDetails", Namespace = "http://www.galtarix.com/agility/services/sdk")]
    [DebuggerStepThrough]
    [GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    public class LicenseServerDetails : IExtensibleDataObject, INotifyPropertyChanged
    {

        [NonSerialized]
        private ExtensionDataObject extensionDataField;

        private int ChallengeField;

        private long LicenseServerKeyField;

        [Browsable(false)]
        public ExtensionDataObject ExtensionData
        {
            get
            {
                return this.extensionDataField;
            }
            set
            {
                this.extensionDataField = value;
            }
        }

        [DataMemberAttribute(IsRequired = true)]
        public int Challenge
        {
            get
            {
                return this.ChallengeField;
            }
            set
            {
                if ((this.ChallengeField.Equals(value) != true))
                {
                    this.ChallengeField = value;
                    this.RaisePropertyChanged("Challenge");
                }
            }
        }

        [DataMemberAttribute(IsRequired = true)]
        public long LicenseServerKey
        {
            get
            {
                return this.LicenseServerKeyField;
            }
            set
            {
                if ((this.LicenseServerKeyField.Equals(value) != true))
                {
                    this.LicenseServerKeyField = value;
                    this.RaisePropertyChanged("LicenseServerKey");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null))
            {
                propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
