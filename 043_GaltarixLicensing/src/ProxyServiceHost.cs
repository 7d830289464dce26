using System;
using System.Threading;
using System.ServiceModel;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using Galtarix.Licensing.TotalAgility.Proxy.WcfServices;
using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using MarshalByRefObject = System.MarshalByRefObject;

namespace Galtarix.Licensing
{
    /// <summary>
    /// Encapsulates main thread processing.
    /// </summary>
    class ProxyServiceHost : IDisposable
    {
        #region Private Fields
        // The main thread.
        private Thread mainThread;
        // A flag that records whether this instance has been disposed.
        private bool disposed;
        // A wait handle to block the main thread running after the start request has been made
        private readonly ManualResetEvent mainThreadWaitHandle = new ManualResetEvent(false);
        // Used to signal a request to stop the main thread.
        private EventWaitHandle shutdownEventWaitHandle;
        // A host to expose the service over Microsoft Windows Communication Foundation (WCF).
        private ServiceHost serviceHost;
        // The service object through which the main thread does its work.
        private LicTotalAgilityProxyService service;
        // Remoting channel used
        private HttpChannel remotingChannel = null;
        // Channel registered to remoting
        private bool registeredRemotingChannel = false;
        // Remoting object reference
        private ObjRef remotingObjRef = null;
        // Logger
        private static readonly Logger Logger = Logger.GetAssemblyLogger<ProxyServiceHost>();
        #endregion


        #region Properties

        public EventWaitHandle ShutdownRequest
        {
            get { return shutdownEventWaitHandle; }
        }

        private bool IsStarted()
        {
            return mainThread != null;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// The name of the event that asks the host to stop (set by the program's -stopservice).
        /// </summary>
        internal const string StopEventName = "Global\\A08ADBEB-9AB9-4FA2-A8E5-52140F7AB840_Galtarix_StopProxyService_EventHandle";

        /// <summary>Starts the host as the Windows service does.</summary>
        public void Start()
        {
            StartService();
        }

        /// <summary>
        /// Creates the stop event, opens the proxy's communications (WCF and Remoting) and starts
        /// the main thread.
        /// </summary>
        public void StartService()
        {
            using (var method = Logger.StartNewActivity("StartService"))
            {
                if (IsStarted())
                {
                    Logger.LogVerbose("Service instance was already started.");
                    return;
                }

                shutdownEventWaitHandle = new EventWaitHandle(false, EventResetMode.ManualReset, StopEventName);
                StartTotalAgilityProxyCommunications();
                mainThread = new Thread(RunThread) { IsBackground = true };
                mainThread.Start();
                Logger.LogVerbose("Service instance started.");
            }
        }

        /// <summary>The event that is set when the host is asked to stop.</summary>
        public EventWaitHandle GetStopHandle()
        {
            return ShutdownRequest;
        }

        public void Stop()
        {
            using (var method = Logger.StartNewActivity(LicenseStrings.Unpack("ᒼᓝᓘᓙᒉᓜᓎᓛᓟᓒᓌᓎᒉᓒᓗᓜᓝᓊᓗᓌᓎ")))
            {
                if (IsStarted())
                {
                    //Signal the main thread wait handle
                    mainThreadWaitHandle.Set();

                    //Wait for the threads to terminate
                    mainThread.Join(3000);
                    mainThread = null;
                }
                else
                {
                    Logger.LogVerbose(LicenseStrings.Unpack("ᒼᓎᓛᓟᓒᓌᓎᒉᓒᓗᓜᓝᓊᓗᓌᓎᒉᓠᓊᓜᒉᓊᓕᓛᓎᓊᓍᓢᒉᓜᓝᓘᓙᓙᓎᓍᒗ"));
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Take yourself off the Finalization queue to prevent finalization code from executing twice.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Implementation of the callback that validates the certificate received from the server.
        /// Only certificates without SSL policy errors are trusted.
        /// </summary>
        /// <param name="sender">Sender object.</param>
        /// <param name="certificate">Certificate.</param>
        /// <param name="chain">Certificate chain.</param>
        /// <param name="policyErrors">SSL policy errors.</param>
        /// <returns><b>true</b> if the certificate passed validation; otherwise <b>false</b>.</returns>
        private static bool RemoteCertificateValidationCallback(
            Object sender,
            X509Certificate certificate,
            X509Chain chain,
            SslPolicyErrors policyErrors)
        {
            return policyErrors == SslPolicyErrors.None;
        }

        #endregion

        #region Protected Methods
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                //If disposing equals true, dispose all managed and unmanaged resources.
                if (disposing)
                {
                    //Dispose managed resources.
                    if(mainThreadWaitHandle != null)
                        mainThreadWaitHandle.Dispose();

                    if (shutdownEventWaitHandle != null)
                        shutdownEventWaitHandle.Dispose();

                    //Close the communications
                    CloseTotalAgilityProxyCommunications();
                }
            }
            this.disposed = true;
        }
        #endregion


        #region Private Methods
        private void RunThread()
        {
            using (var method =
                Logger.StartNewActivity(LicenseStrings.Unpack("ᓀᓊᓒᓝᒉᓏᓘᓛᒉᓜᓎᓛᓟᓒᓌᓎᒉᓜᓝᓘᓙ")))
            {
                // Wait for a start request
                mainThreadWaitHandle.WaitOne();
                Logger.LogVerbose(LicenseStrings.Unpack("ᒻᓎᓌᓒᓎᓟᓎᓍᒉᓜᓝᓘᓙᒉᓜᓎᓛᓟᓒᓌᓎᒉᓎᓟᓎᓗᓝᒗ"));
            }
        }

        private void StartTotalAgilityProxyCommunications()
        {
            using (var method =
                Logger.StartNewActivity(LicenseStrings.Unpack("ᒲᓗᓒᓝᓒᓊᓕᓒᓣᓎᒉᓀᒬᒯᒉᓜᓎᓛᓟᓒᓌᓎ")))
            {
                try
                {
                    //Host the LicTotalAgilityProxyService via WCF
                    service = new LicTotalAgilityProxyService();
                    serviceHost = new ServiceHost(service);
                    serviceHost.Open();

                    //Register LicTotalAgilityProxyService with Microsoft Remoting
                    CreateTotalAgilityProxyCommunications(service);
                }
                catch (Exception e)
                {
                    Logger.LogError(
                        LicenseStrings.Unpack("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓜᓝᓊᓛᓝᒉᒵᓒᓌᒽᓘᓝᓊᓕᒪᓐᓒᓕᓒᓝᓢᒹᓛᓘᓡᓢᒼᓎᓛᓟᓒᓌᓎᒣᒉᓤᒙᓦ"), e.ToString());
                    throw;
                }
            }
        }


        private void CloseTotalAgilityProxyCommunications()
        {
            using (var method =
                Logger.StartNewActivity(LicenseStrings.Unpack("ᒾᓗᓒᓗᓒᓝᓒᓕᓊᓒᓣᓎᒉᓜᓎᓛᓟᓒᓌᓎᓜ")))
            {
                try
                {
                    if (remotingObjRef != null)
                    {
                        // Release the reference to the remoted object
                        RemotingServices.Unmarshal(remotingObjRef);
                        remotingObjRef = null;
                    }
                    if (service != null)
                    {
                        RemotingServices.Disconnect(service);
                    }
                    if (serviceHost != null)
                    {
                        serviceHost.Close();
                        serviceHost = null;
                    }
                    if (service != null)
                    {
                        service.Stop();
                    }
                    if ((remotingChannel != null) && registeredRemotingChannel)
                    {
                        //Remove the channel so that this .net app-domain can exit
                        ChannelServices.UnregisterChannel(remotingChannel);
                        remotingChannel = null;
                        registeredRemotingChannel = false;
                    }
                }
                catch (Exception e)
                {
                    Logger.LogError(
                        LicenseStrings.Unpack("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓞᓗᓒᓗᓒᓝᓒᓊᓕᓒᓣᓎᒉᓜᓎᓛᓟᓒᓌᓎᓜᒣᒉᓤᒙᓦ"), e.ToString());
                    throw;
                }
            }
        }


        private void CreateTotalAgilityProxyCommunications(LicTotalAgilityProxyService srv)
        {
            using (var method =
                Logger.StartNewActivity(LicenseStrings.Unpack("ᒲᓗᓒᓝᓒᓊᓕᓒᓣᓎᒉᓛᓎᓖᓘᓝᓒᓗᓐ")))
            {
                try
                {
                    if (srv == null)
                    {
                        throw new ArgumentNullException(LicenseStrings.Unpack("ᓕᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
                    }

                    //Create the http channel or if it exists for this .net app-domain use it. Note that if this thread registers
                    //the channel its is also this threads responsibility to close it.
                    remotingChannel = (HttpChannel)ChannelServices.GetChannel(LicenseStrings.Unpack("ᓑᓝᓝᓙ"));
                    if (remotingChannel == null)
                    {
                        remotingChannel = new HttpChannel(2424);
                        ChannelServices.RegisterChannel(remotingChannel, false);
                        registeredRemotingChannel = true;
                    }
                    //Register the remoting object
                    remotingObjRef = RemotingServices.Marshal(srv, LicenseStrings.Unpack("ᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
                }
                catch (Exception e)
                {
                    Logger.LogError(
                        LicenseStrings.Unpack("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓒᓗᓒᓝᓒᓊᓕᓒᓣᓎᒉᓛᓎᓖᓘᓝᓒᓗᓐᒣᒉᓤᒙᓦ"), e.Message);
                    throw;
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the ProxyServiceHost class.
        /// </summary>
        public ProxyServiceHost()
        {
        }
        #endregion
    }
}
