using System;
using System.Collections;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.Linq;
using ACLicInf;
using Galtarix.Licensing;
using Galtarix.Licensing.DataReport;
using Galtarix.SAL;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server.Constants;

namespace Galtarix.SAL.Server
{
    /// <summary>SAL LicServer interface class.</summary>
    [ServiceBehavior(Namespace = "sal.galtarix.com", InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class SALicInterface : MarshalByRefObject, ISALicInterface, ACLicInf.ILicInterface, ISALicMetaInterface
    {
        #region Members

        protected System.Collections.Hashtable m_oHostHash = new System.Collections.Hashtable(101);

        private ILicInterfaceImp m_oImp;
        private LicBackgroundFlushWorker m_oFlusher;

        /// <summary>unique identifier for this lic server</summary>
        private System.Guid m_oBootGuid;
        /// <summary>incrementing hashtable key for connections</summary>
        private long m_lLicConnHashKey;
        /// <summary>store our connections for cleanup</summary>
        private System.Collections.Hashtable m_oLicConnHash = System.Collections.Hashtable.Synchronized(new System.Collections.Hashtable(89));
        /// <summary>Cleans up idle connections</summary>
        private LicConnectionCleanupWorker m_oLicConnCleanup;
        /// <summary>The maximum number of simultaneous SAL sessions for the standard edition.</summary>
        private int m_nMaxSessionsNonEnterprise;
        /// <summary>True, if we are connected to a standalone LicServer.</summary>
        private bool m_bIsStandaloneServer;
        /// <summary>Activator for LicImp component</summary>        
        private ManifestActivateLicInterfaceImp m_oActivator;

        private static ManifestActivateLicInterfaceImp sm_oActivator = new ManifestActivateLicInterfaceImp();

        /// <summary>String that represents the version of the SAL LicServer component.</summary>        
        private readonly string m_strServerVersion = LicConnection.GetServerVersion();

        #endregion Members

        #region Constructor

        /// <summary>Create and initialize object.</summary>		
        /// <returns>None</returns>
        internal SALicInterface()
        {
            // A failure during activation is rethrown as error 9002 with a restart-server
            // response.
            try {
                m_oActivator = new ManifestActivateLicInterfaceImp();

                // create the object reference
                m_oImp = new CLicInterfaceImp();
            } catch ( Exception oException ) {
                WrapLicSrvException(this, oException, m_oImp, 9002);
            }
        }

        #endregion Constructor

        #region Init

        /// <summary>Initialize the license server interface.</summary>
        /// <param name="bIsStandaloneServer">True, if a standalone server should be created, false if an enterprise server should be created.</param>
        /// <param name="nMaxSessionNonEnterprise">The maximum number of sessions for non-enterprise servers.</param>		  
        /// <returns>None</returns>
        public void Init(Boolean bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            try{
                InitWithoutFlusher(bIsStandaloneServer, nMaxSessionNonEnterprise);
            } finally {
                // The flusher is created in finally, so it starts even if init throws, provided
                // the implementation object exists.
                if(m_oImp != null)
                    m_oFlusher = new LicBackgroundFlushWorker(m_oImp, TimeSpan.FromMinutes(5));
            }
        }

        /// <summary>Initializes the server state without the background flusher: a new boot guid, the server kind and
        /// session limit, the idle-connection cleanup and the volume-usage report.</summary>
        public void InitWithoutFlusher(Boolean bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            m_oBootGuid = Guid.NewGuid();
            m_bIsStandaloneServer = bIsStandaloneServer;
            m_nMaxSessionsNonEnterprise = nMaxSessionNonEnterprise;
            m_oLicConnCleanup = new LicConnectionCleanupWorker(this, TimeSpan.FromMinutes(5));
            SALicBackgroundDataReport.Start(m_oImp);
        }
        #endregion Init

        #region Shutdown

        /// <summary>Shutdown the license server interface.</summary>
        internal void Shutdown()
        {
            // clean up per license connection objects
            // Stop flushing state information to disk
            if (m_oFlusher != null) {
                m_oFlusher.OnStop();
                m_oFlusher = null;
            }
            // Stop cleanup service from cleaning per hour connections
            if (m_oLicConnCleanup != null) {
                m_oLicConnCleanup.OnStop();
                m_oLicConnCleanup = null;
            }
            // stop the BGWorker
            SALicBackgroundDataReport.Stop();

            DebugConnections();
            // shutdown the LicImp
            if (m_oImp != null) {
                // Dispose is called before the COM reference is released, and the activator is
                // disposed last, after the object it activated.
                m_oImp.Dispose();
                if (Marshal.IsComObject(m_oImp))
                    Marshal.ReleaseComObject(m_oImp);
                m_oImp = null;
                m_oActivator.Dispose();
                m_oActivator = null;
            }
        }

        #endregion Shutdown

        #region InitializeLifetimeService

        /// <summary>InitializeLifetimeService</summary>		
        /// <returns>None</returns>
        public override Object InitializeLifetimeService()
        {
            // Returning null gives the remoting object an unlimited lifetime lease, so it is not
            // collected while clients hold references.
            return null;
        }
        #endregion InitializeLifetimeService

        #region a LicenseHost-object per session is sufficent

        /// <summary>Access the LicencensingHost object through a session attached to this connection</summary>
        /// <param name="oSession">the session oject</param>		
        /// <returns>the licensingHost object accossiated to the oSession</returns>
        /// <remarks>A comp license running on a server is kept alive by a pinger thread which runs every 4 minutes. 
        /// Therefore per license connection(SALClient) we must have one host(SALClients may share the same host).</remarks>
        internal LicenseTracker GetLicHost(SALicSession oSession)
        {
            LicenseTracker oLicHost = null;
            // Host lookup and creation are guarded by the connection table's lock, the same lock
            // used by cleanup and ClearUnusedHosts, so a host cannot be removed while it is being
            // shared.
            lock (m_oLicConnHash.SyncRoot) {
                //!host already available for the client?
                if (!m_oHostHash.Contains(oSession.HostKey)) {
                    //create and add a new host object for this licenseConnection

                    // find an existing host for merge services
                    oLicHost = FindHostByClusterId(oSession.ClusterID);

                    // A host found by cluster id is reused without being added under this
                    // session's key; only a newly created or shared host is stored under it.
                    if (oLicHost == null) {
                        oLicHost = CreateOrShareLicHost(oSession);

                        // Hashtable.Add throws if the key exists; the Contains check above under
                        // the same lock prevents that.
                        m_oHostHash.Add(oSession.HostKey, oLicHost);
                    }
                }
                else
                    oLicHost = (LicenseTracker)m_oHostHash[oSession.HostKey];
            }
            return oLicHost;
        }


        private LicenseTracker FindHostByClusterId(string clusterId)
        {
            if (!string.IsNullOrEmpty(clusterId)) {
                // SingleOrDefault throws if more than one host key carries the same cluster id, so
                // each cluster id must map to at most one host.
                var result = m_oHostHash.Keys.Cast<string>()
                        .Select(key => new { key, session = new SALicSession(key) })
                        .Where(x => string.Compare(x.session.ClusterID, clusterId, StringComparison.OrdinalIgnoreCase) == 0)
                        .Select(x => (LicenseTracker)m_oHostHash[x.key])
                        .SingleOrDefault();

                return result;
            }

            return null;
        }

        private LicenseTracker CreateOrShareLicHost(SALicSession oSession)
        {
            // A root cluster session has instance 0, no cluster id and no user; only such sessions
            // count toward the non-enterprise session limit and take part in merge sharing.
            var registerAsRootCluster = oSession.InstanceID == 0 &&
                                        string.IsNullOrEmpty(oSession.ClusterID) &&
                                        string.IsNullOrEmpty(oSession.User);

            var isRegularMerge = oSession.IsMerge && registerAsRootCluster;

            LicenseTracker oLicHost = null;
            string clusterLicenseHostKey = SALConstants.strEmpty;
            string mergeClusterLicenseHostKey = SALConstants.strEmpty;
            bool hasClusterHost = false, hasMergeClusterHost = false;
            int clusterCount = 0;

            if (registerAsRootCluster) {
                // Counts the root cluster hosts already registered for the same machine
                // (case-insensitive), and for merge sessions records the first host with session
                // id 0 and the first with a nonzero session id.
                foreach (string key in m_oHostHash.Keys) {
                    var session = new SALicSession(key);
                    if (string.IsNullOrEmpty(session.ClusterID) &&
                        string.IsNullOrEmpty(session.User) &&
                        string.Compare(oSession.MachineName, session.MachineName, StringComparison.OrdinalIgnoreCase) == 0) {
                        clusterCount++;

                        if (oSession.IsMerge) {
                            if (session.SessionID == 0 && !hasClusterHost) {
                                hasClusterHost = true;
                                clusterLicenseHostKey = key;
                            } else if (session.SessionID != 0 && !hasMergeClusterHost) {
                                mergeClusterLicenseHostKey = key;
                                hasMergeClusterHost = true;
                            }
                        }
                    }
                }
            }

            if (isRegularMerge) {
                if (hasClusterHost) {
                    if (hasMergeClusterHost) {
                        // When a merge host already exists next to the cluster host, the pair is
                        // counted as one session against the limit.
                        clusterCount--;
                    }

                    // A nonzero merge session joins the existing cluster host as long as no
                    // separate merge host has been registered yet.
                    if (oSession.SessionID != 0 && !hasMergeClusterHost) {
                        oLicHost = (LicenseTracker)m_oHostHash[clusterLicenseHostKey];
                    }
                }
            }

            // A session with id 0 joins an already registered merge host instead of creating a new
            // one.
            if (isRegularMerge && oSession.SessionID == 0) {
                if (hasMergeClusterHost) {
                    oLicHost = (LicenseTracker)m_oHostHash[mergeClusterLicenseHostKey];
                }
            }

            // create new pseudo License Host
            if (oLicHost == null) {
                if (registerAsRootCluster) {
                    CheckLicenseIfExceededMaxSessions(clusterCount);
                }

                oLicHost = new LicenseTracker(m_oImp, oSession.ToString());

                // The first nonzero merge session on a machine with no hosts yet is also
                // registered under a per-machine cluster key, so later sessions on that machine
                // can find it.
                if (isRegularMerge && oSession.SessionID != 0 && !hasClusterHost && !hasMergeClusterHost) {
                    string clusterKey = string.Format(StringDecoder.Decode("ᓤᒙᓦᒣᒙᒣᒙᒣᒶᓎᓛᓐᓎ"), oSession.MachineName);
                    m_oHostHash.Add(clusterKey, oLicHost);
                }
            }

            return oLicHost;
        }

        /// <summary>Checks MetaStart feature if nSessionCount is greater or equal than the maximum
        /// number of sessions for non-enterprise servers.</summary>
        private void CheckLicenseIfExceededMaxSessions(int nSessionCount)
        {
            if (ExceededMaxSessions(nSessionCount)) {
                CheckEnterpriseOrStandardUpgradeLicense();
            }
        }

        /// <summary>Checks MetaStart feature if nSessionCount is greater or equal than the maximum
        /// number of sessions for non-enterprise servers.</summary>
        protected virtual void CheckEnterpriseOrStandardUpgradeLicense()
        {
            // Either license alone lifts the session limit; only when both checks return false is
            // the session refused with error 9006.
            if (!CheckLicense(SALicenseIds.Enterprise) && !CheckLicense(SALicenseIds.StandardEditionUpgrade)) {
                throw new SALicSrvException(this, 9006, SALicClientErrResponseEnum.RetryNextServer);
            }
        }

        /// <summary>Returns true if nSessionCount is greater or equal than the maximum
        /// number of sessions for non-enterprise servers.</summary>
        private bool ExceededMaxSessions(int nSessionCount)
        {
            // The new session is counted too, so with a maximum of 2 the check fails once two
            // matching hosts already exist (2 + 1 > 2) and the third session needs an enterprise
            // or upgrade license.
            bool bRet = ( nSessionCount + 1 ) > m_nMaxSessionsNonEnterprise;
            return bRet;
        }

        private bool CheckLicense(SALicenseIds eLicense)
        {
            const int SALIC_NO_FULLMETA_LICENSE_AVAILABLE = 8010;
            const int SALIC_NO_STANDARD_METASTART_AVAILABLE = 8034;

            int nLicenseHandle = 0;

            try {
                // Throws an exception if no standard license is available, call should be ignored.
                m_oImp.CheckFeatureLicense((int)eLicense, ref nLicenseHandle);
                return true;
            }
            catch (Exception exception) {
                SALicSrvException el = TranslateToLicSrvException(this, exception, m_oImp);
                int error = el.Error;

                // Only the two "no license available" codes mean the feature is absent and map to
                // false; any other failure is rethrown so a broken implementation is not taken as
                // a missing license.
                if (error == SALIC_NO_STANDARD_METASTART_AVAILABLE || error == SALIC_NO_FULLMETA_LICENSE_AVAILABLE)
                {
                    return false;
                }

                throw;
            }
        }

        #endregion a LicenseHost-object per session is sufficient

        #region LicConnectionCleanup

	  	/// <summary>Remove dead and idle license connections.</summary>		
	  	/// <returns>None</returns>
        internal void LicConnectionCleanup()
        {
            // Removal runs under the same lock as key allocation and host lookup, so no operation
            // sees a half-removed connection.
            lock (m_oLicConnHash.SyncRoot) {
                RemoveDeadConnections();
            }
        }

        private void RemoveDeadConnections()
        {
            System.Collections.ArrayList oRemove = new System.Collections.ArrayList();
            string strDeadSessions = String.Empty;

            foreach (DictionaryEntry oEntry in m_oLicConnHash) {
                LicConnection oData = (LicConnection)oEntry.Value;
                if (oData.IsConnInvalid()) {
                    oRemove.Add(oEntry.Key);
                } else {
                    // clean up connections per connection basis.
                    TimeSpan oSpan = DateTime.Now - oData.GetLastAccess();
                    // Connections idle for more than 20 minutes are disposed and logged; invalid
                    // ones are only removed from the table.
                    if (oSpan.TotalMinutes > 20) {
                        strDeadSessions += oData.ToString() + Environment.NewLine;
                        oRemove.Add(oEntry.Key);
                        SALicSession oSession = oData.GetOwnerData();
                        oData.Dispose();
                        ClearUnusedHosts(oSession);
                    }
                }
            }

            // log dead sessions
            if (strDeadSessions.Length > 0) {
                String strEvtLogMessage = String.Concat(StringDecoder.Decode("ᒽᓑᓎᒉᓏᓘᓕᓕᓘᓠᓒᓗᓐᒉᓌᓘᓗᓗᓎᓌᓝᓒᓘᓗᓜᒉᓠᓎᓛᓎᒉᓗᓘᓝᒉᓙᓛᓘᓙᓎᓛᓕᓢᒉᓍᓒᓜᓙᓘᓜᓎᓍᒣᒉ"), Environment.NewLine, strDeadSessions);
                SAEventLogger.WriteErrorToEventLog(String.Concat(StringDecoder.Decode("ᒼᒪᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎᒗᒻᓎᓖᓘᓟᓎᒭᓎᓊᓍᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᓜᒑᒒᒣᒉ"), strEvtLogMessage));
            }

            // Cleanup more memory leaks. All thereby released objects should be removed.
            foreach (object oItem in oRemove)
                m_oLicConnHash.Remove(oItem);

            DebugConnections();
        }

        private void DebugConnections()
        {
        }

        #endregion LicConnectionCleanup

        #region GetLicSrvKey

        /// <summary>Access the SAL LicServerKey</summary>		
        /// <param name="strHost">the host string, starting with sales10_05 followed by session 
        /// and instance id.</param>
        /// <param name="strName">The name.</param>
        /// <param name="lLicServerKey">the license key.</param>
        /// <param name="oBootGuid">The boot guid.</param>
        /// <returns>the license key.</returns>
        public byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid)
        {
            try {
                oBootGuid = m_oBootGuid;
                SALicSession oSession = new SALicSession(strHost);

                // A standalone server accepts only sessions naming its own machine; the full DNS
                // name is used when it resolves, otherwise the short host name.
                if (m_bIsStandaloneServer) {
                    string fullDnsHostName = String.Empty;
                    try {
                        fullDnsHostName = Dns.GetHostEntry(String.Empty).HostName;
                    } catch (Exception) {
                        fullDnsHostName = Dns.GetHostName();
                    }
                    if (!oSession.MachineName.Equals(fullDnsHostName, StringComparison.OrdinalIgnoreCase)) {
                        throw new SALicSrvException(this, 9003, SALicClientErrResponseEnum.RetryNextServer);
                    }
                }
                //use the session attribute machine, instance and sessionid to share
                //a based LicHost
                LicenseTracker oHost = GetLicHost(oSession);

                //pass down a session to licenseExecute to share e.g. SALInterface
                //session with Meta license mapped session
                //This is just a container object because we can't pass down a reference
                //to the LicenseHost object. CLicInterfaceImp::GetLicSrvKey identifies
                //LicenseStarter objects based on a Guid.
                LicConnection oLicEx = new LicConnection(m_oImp, oHost, oSession, strName);
                
                // lock threads from performing operations during cleanup
                lock (m_oLicConnHash.SyncRoot) {
                    // A counter of zero means this is the first connection since the server object
                    // was created, so an information entry is written to the event log only once.
                    if (0 == m_lLicConnHashKey) {
                        SALicSrvException oException;
                        oException = new SALicSrvException(this, 9005, SALicClientErrResponseEnum.Retry);
                        SAEventLogger.WriteToEventLog(oException.Message, System.Diagnostics.EventLogEntryType.Information);
                    }
                    // Hashtable.Add throws on a duplicate key; the key must therefore never repeat
                    // for the lifetime of the server, which holds because the counter only grows
                    // and is never reset.
                    m_oLicConnHash.Add(m_lLicConnHashKey, oLicEx);

                    // access the connection object(1000 times per second)
                    // A Megbyte Mem Leak will be eventually become host memory no matter
                    // what size long is. eg. 600 days for a Megabyte
                    // 1.2 Mio are used per billion connctions to hash size
                    m_lLicConnHashKey++;

                    // The key just stored is one below the counter; returning m_lLicConnHashKey -
                    // 1 keeps the caller's key equal to the hashtable key even though the
                    // increment ran first. Example: counter 7 stores the connection under 7,
                    // becomes 8, and 7 is returned.
                    lLicServerKey = m_lLicConnHashKey - 1;
                }
            }
            catch ( Exception oException ) {
                // Errors are sent back as serialized exceptions; null means success.
                return SALicObjectSerializer.SerializeObject(TranslateToLicSrvException(this, oException, m_oImp));
            }
            return null;
        }
        #endregion GetLicSrvKey

        #region Execute

		/// <summary>Access the SAL LicServerKey</summary>		
		/// <returns>the license key</returns>
        public byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation,
                              object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
        {
            // A boot guid from an earlier server run means the client's key belongs to an old
            // connection table, so the client is told to reconnect before any lookup.
            if (oBootGuid.CompareTo(m_oBootGuid) != 0) {
                return SALicObjectSerializer.SerializeObject(new SALicSrvException(this, 9004, SALicClientErrResponseEnum.Reconnect));
            }
            try {
                // These two operations need no connection and are answered before the key lookup,
                // so they work for any client with the current boot guid.
                switch (eOperation) {
                    case LicOperationEnum.loeGetLicensingHosts:
                        oReturn = GetLicHosts();
                        return null;
                    case LicOperationEnum.loeGetAllCurrConStLic:
                        oReturn = SALicObjectSerializer.SerializeObject(GetConnectedStationLicenses().ToArray());
                        return null;
                }
            }
            catch ( Exception oException ) {
                byte[] oSerialExcep = SALicObjectSerializer.SerializeObject(oException);
                return oSerialExcep;
            }

            // The Hashtable indexer returns null for an unknown key, for example one removed by
            // idle cleanup, which leads to the reconnect error below.
            LicConnection oExecute = (LicConnection)m_oLicConnHash[lLicServerKey];

            if (oExecute != null) {
                byte[] oLeftOver = oExecute.Execute( eOperation, oArgArray, ref oReturn, ref oRefArgArray );
                // After dispose, the host is released once no valid connection refers to it.
                if (eOperation == LicOperationEnum.loeDispose) {
                    ClearUnusedHosts(oExecute.GetOwnerData());
                    DebugConnections();
                }

                if ( eOperation == LicOperationEnum.loeStartLicenseServices ) {
                    // For starting license services, a ServerData entry with the host list is
                    // appended to the reference arguments; if listing fails it still carries an
                    // empty list and the exception, so the call itself does not fail.
                    ArrayList oRefArray = oRefArgArray[0] as ArrayList;
                    if (oRefArray != null) {
                        try {
                            string[] mergeClusterMachines = GetLicHosts();
                            oRefArray.Add(new ServerData(mergeClusterMachines));
                        }
                        catch ( Exception err ) {
                            oRefArray.Add(new ServerData(new string[0]) { Exception = err });
                        }
                        oRefArgArray = oRefArray.ToArray();
                    }
                }

                return oLeftOver;
            }
            else {
                // Internal Server Error
                return SALicObjectSerializer.SerializeObject(new SALicSrvException(this, 9004, SALicClientErrResponseEnum.Reconnect));
            }
        }

        #endregion Execute

        #region Close unused licensing hosts

        private void ClearUnusedHosts(SALicSession oSession)
        {
            lock (m_oLicConnHash.SyncRoot) {
                bool bHostStillUsed = false;

                foreach ( DictionaryEntry oEntry in m_oLicConnHash ) {
                    LicConnection oData = (LicConnection) oEntry.Value;
                    // A host counts as used if any valid connection still has the same host key,
                    // compared case-insensitively.
                    if ( !oData.IsConnInvalid() && oData.GetOwnerData().HostKey.Equals(oSession.HostKey , StringComparison.OrdinalIgnoreCase )) {
                        bHostStillUsed = true;
                        break;
                    }
                }

                LicenseTracker oLicHost = (LicenseTracker) m_oHostHash[oSession.HostKey];
                // ContainsKey keeps Remove limited to hosts that are actually registered under
                // this key.
                if (!bHostStillUsed && m_oHostHash.ContainsKey(oSession.HostKey)) {
                    // release all references to this host object
                    m_oHostHash.Remove(oSession.HostKey);
                    DebugConnections();
                }
            }
        }

        #endregion Close unused licensing hosts

        #region Ping

        /// <summary>Access the SAL LicServerKey</summary>		
        /// <returns>the license key.</returns>
        public Guid Ping()
        {
            return m_oBootGuid;
        }

        #endregion Ping

        #region getConnectedLicensesMethods
        /// <summary>Get All hosts in license server connection hash.</summary>		
        /// <returns>string array of license host. If the stop was connected during the call, it may contain duplicate names.</returns>
        private string[] GetLicHosts()
        {
            try {
                System.Collections.Specialized.StringCollection oHostHash;
                oHostHash = new System.Collections.Specialized.StringCollection();

                lock (m_oLicConnHash.SyncRoot)
                {
                    foreach (DictionaryEntry oEntry in m_oLicConnHash)
                    {
                        LicConnection oData = (LicConnection)oEntry.Value;
                        
                        // Only valid connections with a positive max-use feature count are listed,
                        // each station name once.
                        if (!oData.IsConnInvalid() && oData.GetFeatureCountConnectionMaxUses() > 0)
                        {
                            string hostName = oData.GetConnectedStationName();
                            if (!oHostHash.Contains(hostName)) {
                                oHostHash.Add(hostName);
                            }
                        }
                    }
                }

                // add open V9 connections
                int nNumClients = m_oImp.GetRemoteClientCount();
                for (int i = 0; i < nNumClients; i++) {
                    string strIPAddress = "";
                    string strMachine = "";
                    string strUser = "";
                    int nFeatureId = 0;
                    int nNumLicenses = 0;
                    m_oImp.GetRemoteClientInfo(i, ref strMachine, ref strIPAddress, ref strUser);
                    int nCountFeatures = m_oImp.GetRemoteClientFeatureCount(strMachine, strUser);

                    for (int j = 0; j < nCountFeatures; j++) {
                        m_oImp.GetRemoteClientFeature(strMachine, strUser, j, out nFeatureId, out nNumLicenses);
                        // Remote clients add their address once per license held, so the result
                        // may repeat names. Example: a client with 3 licenses of one feature adds
                        // its address three times.
                        while (nNumLicenses-- > 0) {
                            oHostHash.Add(strIPAddress);
                        }
                    }
                }

                string[] retArray = new string[oHostHash.Count];
                oHostHash.CopyTo(retArray, 0);

                return retArray;
            }
            catch ( Exception oException ) {
                ThrowLicSrvException(this, oException, m_oImp);
            }
            return null;
        }

        #region getConnectedLicenses
        internal List<IConnectedStationLicense> GetConnectedStationLicenses()
        {
            try {
                var licenses = new List<IConnectedStationLicense>();

                lock (m_oLicConnHash.SyncRoot)
                {
                    var temp = new Dictionary<LicenseTracker, string>();
                    foreach (DictionaryEntry oEntry in m_oLicConnHash)
                    {
                        LicConnection oData = (LicConnection)oEntry.Value;
                        if (!oData.IsConnInvalid())
                        {
                            // In a merge scenario we have one session per license connection, but only one license host for all sessions, 
                            // so we need to collect the associated session keys (one per connection) and 
                            // join the associated machine names into a new session string 
                            // The session string serves as a key to map the aggregated machine names back to its associated license host object
                            if (!temp.ContainsKey(oData.Host))
                            {
                                temp.Add(oData.Host, oData.Host.HostKey);
                            }
                            else
                            {
                                var sessionKey = temp[oData.Host];
                                var session = new SALicSession(sessionKey);
                                var machines = session.MachineName.Split(',').ToList();
                                machines.Add(oData.Host.MachineName);
                                var c = new SALicSession(String.Join(StringDecoder.Decode("ᒕᒉ"), machines.Distinct()), session.SessionID,
                                    session.InstanceID, session.IsMerge, session.ClusterID, session.User);

                                // Keep the incoming host key for the smaller merge scenario!
                                // Only update the hash if it is another (bigger) session
                                if (sessionKey != oData.Host.HostKey)
                                {
                                    temp[oData.Host] = c.HostKey;                                    
                                }
                            }
                        }
                    }

                    // Now get all connected stations from the license host object
                    // with the corresponding session.
                    // All sessions (connections) which have the same license host 
                    // are merged into one session.
                    // This special session then contains all machines accordingly
                    foreach (var entry in temp)
                    {
                        licenses.AddRange(entry.Key.GetConnectedStationLicenses(entry.Value));
                    }                    
                }

                // add open V9 connections
                int nNumClients = m_oImp.GetRemoteClientCount();
                for (int i = 0; i < nNumClients; i++) {
                    string strIPAddress = "";
                    string strMachine = "";
                    string strUser = "";
                    int nFeatureId = 0;
                    int nNumLicenses = 0;
                    m_oImp.GetRemoteClientInfo(i, ref strMachine, ref strIPAddress, ref strUser);
                    int nCountFeatures = m_oImp.GetRemoteClientFeatureCount(strMachine, strUser);

                    for (int j = 0; j < nCountFeatures; j++) {

                        m_oImp.GetRemoteClientFeature(strMachine, strUser, j, out nFeatureId, out nNumLicenses);
                        licenses.Add(new SALicConnectedStationLicense(strIPAddress, nFeatureId,
                                m_oImp.GetSystemLicenseName(nFeatureId), nNumLicenses, ConnectedStationType.V9));
                    }
                }

                return licenses;
            }
            catch (Exception oException) {
                ThrowLicSrvException(this, oException, m_oImp);
            }

            return null;
        }
        #endregion getConnectedLicenses
        #endregion getConnectedLicensesMethods


        #region Interface for WCF

        /// <summary>
        /// Updates the server time from the client attached to this connection.
        /// As parameter we get the client time because it may have changed, e.g. because of an hour change (winter or summer).
        /// </summary>
        /// <param name="strHost"></param>
        /// <param name="strName"></param>
        /// <param name="lLicServerKey"></param>
        /// <param name="oBootGuid"></param>
        /// <param name="retEx"></param>
        public void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, ref SALicSrvExceptionWcf retEx)
        {
            retEx = null;

            byte[] oResult = GetLicSrvKey(strHost, strName, ref lLicServerKey, ref oBootGuid);

            if (oResult != null)
            {
                SALicSrvException oExcept = (SALicSrvException)SALicObjectSerializer.DeserializeObject(oResult);

                // Wrap exception into objects serializable over WCF
                retEx = new SALicSrvExceptionWcf(oExcept);
            }
        }


        /// <summary>
        /// The main interface operation for executing license server tasks.
        /// It is used by WCF as delegate for several external defined license server operations.
        /// It replaces the communication over .net remoting.
        /// </summary>
        /// <param name="lLicServerKey">Point in an ever increasing sequence. It's not possible, that the count is reset.
        /// The license server stores all LicExecute objects in a HashTable with this key, therefore the key must be unique
        /// during the whole lifetime of the license server (from start up to shut down).
        /// </param>
        /// <param name="oBootGuid">Unique for each license server start up. E.g. the request contains a valid license server key, too.
        /// If both values are correct, the LicExecute object, addressed by lLicServerKey is returned and can be used to call operations upon.</param>
        /// <param name="eOperation">Determines the operation, which should be excecuted. One of the defined enum values.</param>
        /// <param name="oArgArray">Array with correct and ordered parameters for several license server operations.</param>
        /// <param name="oReturn">Contains operation dependent additional information upon a exeute operation.</param>
        /// <param name="oRefArgArray">Array with correct and ordered out parameters for several license server operations.</param>
        /// <param name="retEx"></param>
        public void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
                                    ref object oReturn, ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx)
        {
            retEx = null;

            // .NET Remoting Execute Call
            byte[] serializedException = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn, ref oRefArgArray);

            // Check for GetLicensingHosts operation
            if (eOperation == (int)LicOperationEnum.loeGetLicensingHosts
                || eOperation == (int)LicOperationEnum.loeGetSystemInfo)
            {
                // For these operations the string array result is sent back in the reference array
                // and the return value is cleared.
                oRefArgArray = (string[])oReturn;
                oReturn = null;
            }

            if (serializedException != null)
            {
                Exception excep = (Exception)SALicObjectSerializer.DeserializeObject(serializedException);
                SALicSrvException retExcep = null;

                // Exceptions that are not license server exceptions are wrapped as error 7002 with
                // a restart-client response, so WCF always gets a SALicSrvExceptionWcf.
                if(! (excep is SALicSrvException))
                {
                    retExcep = new SALicSrvException(this, 7002, SALicClientErrResponseEnum.Throw, (Exception)excep);
                }else
                {                    
                    retExcep = (SALicSrvException)excep;
                }

                // Wrap exception into objects serializable over WCF
                retEx = new SALicSrvExceptionWcf(retExcep);
            }
        }

        /// <summary>
        /// Implementation of ISALicInterface interface. 
        /// Thread-safe interface call for WCF communication.
        /// </summary>
        /// <param name="strHost">Unique host name from the server windows environment.</param>
        /// <param name="strName">End user string (e.g. license server name)</param>
        /// <param name="lLicServerKey">Client unique server key initialized with -1. If -1, GetLicSrvKey is called first.</param>
        /// <param name="oBootGuid">
        /// Client unique boot guid. Set after GetLicSrvKey.
        /// License server stores it's own boot guid, which must conform to this one. When license
        /// server starts it uses as boot guid the current date and time, e.g. 9. September 2010 16:39:10.
        /// This boot guid is send back to the client,
        /// </param>
        /// <param name="clientDate">Actual client date. Send to server, to check if client date differs more than 2 days from server date.
        /// The date is updated to server date when use license operation occurs (e.loeSetOperationHours).</param>
        /// <param name="eOperation">Execute operation</param>
        /// <param name="bDisposeConnection">
        /// If true, the remote connection will be disposed after execution of the operation.
        /// Don't use this functionality, when using asynchronous calls!
        /// </param>
        /// <param name="oArgArray">Array of operation arguments. Opposite to the oRefArgArray, this argument array may contain null values.</param>
        /// <param name="oRefArgArray">
        /// Null arguments are not send over WCF. If you want to send aruments as null, you
        /// have to set every single empty argument with a specific one specified System.Type.EmptyType as an indicator
        /// for null. Every argument which is not an param ref or out, must be null on the client side (see GetOperationHours method).
        /// </param>
        /// <returns>execution return</returns>
        public object Execute2(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, 
                                DateTime clientDate, LicOperationEnum eOperation, bool bDisposeConnection,
                                object[] oArgArray, ref object[] oRefArgArray)
        {
            // check clientDate
            ValidateDateDiff(clientDate);

            bool retryAfterDisconnect = false;

            // A key of -1 means the client has no connection yet; one is opened first, and that
            // connection is disposed again if the operation fails.
            if (lLicServerKey == -1)
            {
                SALicSrvExceptionWcf retEx = null;
                GetLicSrvKeyWithException(strHost, strName, ref lLicServerKey, ref oBootGuid, ref retEx);
                if (retEx != null)
                {
                    throw new FaultException<SALicSrvExceptionWcf>(retEx);
                }
                retryAfterDisconnect = true;
            }
            try
            {
                try
                {
                    object execReturn = ExecuteWithFaultException(lLicServerKey, oBootGuid, eOperation, oArgArray, ref oRefArgArray);
                    return execReturn;
                }
                catch
                {
                    // For the SSL operations we need to disconnect if we cannot connect for some reason.
                    // SSL operations are executed every time, when a license is deactivated.
                    // Normal connections are discarded only if an application exit occurs, but not if a service is stopped, 
                    // because it may happen that the service is restarted after a while. 
                    // In this case no call to GetLicSrvKey is done, therefore the connection to the license
                    // server will get lost.
                    // In order to avoid endless retries of execute operations, we call directly the GetLicSr key method.
                    if (retryAfterDisconnect)
                    {
                        bDisposeConnection = true;
                    }
                    throw;
                }
            }
            finally
            {
                // Dispose runs in finally, after success or failure; the key is reset to -1 so the
                // client requests a new one next time.
                if (bDisposeConnection)
                {
                    object[] oReturnObj = null;
                    ExecuteWithFaultException(lLicServerKey, oBootGuid, LicOperationEnum.loeDispose, null, ref oReturnObj);
                    lLicServerKey = -1;
                }
            }
        }

        /// <summary>
        /// Returns the server version.
        /// </summary>
        /// <returns>A string representation of the actual server version.</returns>
        public string GetServerVersion()
        {
            return m_strServerVersion;
        }

        #region Private helper methods

        private object ExecuteWithFaultException(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object[] oRefArgArray)
        {
            SALicSrvExceptionWcf retEx = null;
            object oReturnObj = null;
            ExecuteWithException(lLicServerKey, oBootGuid, (int)eOperation, oArgArray, ref oReturnObj, ref oRefArgArray, ref retEx);
            
            // handle exception after unserializing
            if (retEx != null)
            {
                throw new FaultException<SALicSrvExceptionWcf>(retEx);
            }

            return oReturnObj;
        }

        /// <summary>
        /// Checks if the day difference between client and server date is greater than 2 days.
        /// </summary>
        /// <param name="clientDate"></param>
        private static void ValidateDateDiff(DateTime clientDate)
        {
            DateTime utcNow = DateTime.Now;
            // TimeSpan.Days truncates, so a difference of up to 2 days and 23 hours is still
            // accepted, and the sign is ignored.
            TimeSpan utcDiff = utcNow.ToUniversalTime() - clientDate.ToUniversalTime();
            int dayDiff = Math.Abs(utcDiff.Days);

            // If date difference is only some days, e.g. 2, we can accept this. 
            // We only want the real actual day of the client!
            if (dayDiff > 2)
            {
                SALicSrvExceptionWcf retEx = new SALicSrvExceptionWcf { 
                    Error = 7003,
                    Message = DateTime.Now.ToShortDateString() + StringDecoder.Decode("ᒉ") + clientDate.ToShortDateString()
                }; 
                throw new FaultException<SALicSrvExceptionWcf>(retEx);
            }
        }

        public void GetLicenseInfo(long lLicServerKey, Guid oBootGuid,
                                  int eOperation,
                                  object[] oArgArray,
                                  ref object oReturn,
                                  ref object[] oRefArgArray, 
                                  ref SALicenseInfo licInfo,
                                  ref SALicSrvExceptionWcf retEx)
        {
            byte[] oSerialExcep = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray,
                                          ref oReturn, ref oRefArgArray);
            // On success the return value must be a serialized SALicenseInfo; anything else is
            // reported as an error message with no license info.
            if (oSerialExcep == null)
            {
                object oEntry = SALicObjectSerializer.DeserializeObject(oReturn as byte[]);
                if (oEntry is SALicenseInfo)
                {
                    licInfo = (SALicenseInfo)oEntry;
                    retEx = null;
                    return;
                }
                retEx = new SALicSrvExceptionWcf();
                retEx.Message = StringDecoder.Decode("ᒾᓗᓔᓗᓘᓠᓗᒉᓝᓢᓙᓎᒉᓝᓘᒉᓍᓎᓜᓎᓛᓒᓊᓕᓒᓣᓎ");
                licInfo = null;
                return;
            }
          
            object oEx = SALicObjectSerializer.DeserializeObject(oSerialExcep);
            if (oEx is SALicSrvException)
            {
                retEx = new SALicSrvExceptionWcf((SALicSrvException)oEx);
                licInfo = null;
                return;
            }

            retEx = new SALicSrvExceptionWcf();
            retEx.Message = StringDecoder.Decode("ᒾᓗᓔᓗᓘᓠᓗᒉᒮᓁᒬᒮᒹᒽᒲᒸᒷᒉᓝᓢᓙᓎᒉᓝᓘᒉᓍᓎᓜᓎᓛᓒᓊᓕᓒᓣᓎ");
            licInfo = null;
        }

        #endregion
        #endregion

        #region GetLicSrvExceptionStatics
        /// <summary>Determine what the Client should do upon this error.</summary>		
        /// <param name="oImp">Valid LicSrv-Implementation reference.</param>
        /// <param name="eError">LicServerMessage.</param>
        /// <returns>The enum Error for the Client. Default is SELER_RESTART_CLIENT.</returns>
        private static SALicClientErrResponseEnum DetermineClientResponse(ILicInterfaceImp oImp, int eError)
        {
            // The default response is to restart the client application; it is raised to a license
            // server restart only if the implementation reports a background failure.
            SALicClientErrResponseEnum eClientResponse = SALicClientErrResponseEnum.Throw;

            // If Error is unknown, ask the implentation.
            if (eClientResponse == SALicClientErrResponseEnum.Throw) {
                try {
                    // ask the imp for a background exception flagged during the poller process...
                    oImp.CheckForBackgroundException();
                }
                catch {
                    eClientResponse = SALicClientErrResponseEnum.RetryNextServer;
                }
            }

            return eClientResponse;
        }

        /// <summary>
        /// Some SAL-LicImp Exceptions are filtered.
        /// </summary>
        /// <param name="nComErrorCode"></param>
        /// <returns></returns>
        private static int GetLicSrvError(int nComErrorCode)
        {
            // Only the low 16 bits of the COM HRESULT carry the license server code. Example:
            // 0x80041F4A masks to 0x1F4A = 8010, which lies in 8000..9999 and is kept; a code
            // outside that range gives 0.
            int lowError = (int)(((UInt32)nComErrorCode) & 0x0000FFFF);

            if (lowError >= 8000 && lowError <= 9999) {
                return lowError;
            }
            return 0;
        }

        /// <summary>
        /// Convert exception to a SAL license server exception, which must derive from Exception.
        /// </summary>
        /// <param name="oSource">source in which the exception occured</param>
        /// <param name="oException">exception object</param>
        /// <param name="oImp">implementation</param>
        /// <returns> a SAL license server exception</returns>
        private static SALicSrvException TranslateToLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp)
        {
            // License server exceptions pass unchanged; COM errors are mapped by their low word;
            // everything else becomes error 9001.
            if (oException is SALicSrvException) {
                // unchanged past through
                return (SALicSrvException)oException;
            } else if (oException is COMException) {
                // Sub Error Detection for this specific exception type
                COMException oCOMException = (COMException)oException;

                int nError = GetLicSrvError(oCOMException.ErrorCode);
                // Zero means the COM error is not a license server code, so it is wrapped as the
                // generic 9000 with a restart-server response instead.
                if (nError != 0) {
                    SALicClientErrResponseEnum eClientResponse = DetermineClientResponse(oImp, nError);
                    return new SALicSrvException(oSource, nError, eClientResponse, oCOMException.Message, String.Empty);
                } else {
                    return new SALicSrvException(oSource, 9000, SALicClientErrResponseEnum.RetryNextServer, nError.ToString() + StringDecoder.Decode("ᒉ") + oCOMException.Message);
                }
            } else
                return new SALicSrvException(oSource, 9001, SALicClientErrResponseEnum.RetryNextServer, oException);
        }

        /// <summary>
        /// The public interface accepting .NET exceptions to find the SAL license server specific sub errors.
        /// </summary>
        /// <param name="oSource">source in which the exception occured</param>        
        public static void ThrowLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp)
        {
            throw TranslateToLicSrvException(oSource, oException, oImp);
        }

        /// <summary>Console friendly wrapper for exceptions.</summary>		
        /// <param name="oSource">Exception source usually "this".</param>
        /// <param name="oException">Exception being wrapped.</param>
        /// <param name="oImp">The COM implementation.</param>
        /// <param name="nCode">Error code to use for wrapping.</param>
        /// <returns>None</returns>
        internal static void WrapLicSrvException(Object oSource, Exception oException, ILicInterfaceImp oImp, int nCode)
        {
            string strMessage;
            SALicClientErrResponseEnum eClientResponse;
            
            eClientResponse = SALicClientErrResponseEnum.RetryNextServer;

            if (oException is SALicSrvException) {
                // unchanged past through 
                SALicSrvException oExce = (SALicSrvException)oException;
                strMessage = oExce.Error + StringDecoder.Decode("ᒉ") + oExce.Source + StringDecoder.Decode("ᒉ") + oExce.Message;
                eClientResponse = oExce.ClientResponse;
            } else if (oException is COMException) {
                // Sub Error Detection for this specific exception type
                COMException oCOMException = (COMException)oException;
                strMessage = oCOMException.ErrorCode + StringDecoder.Decode("ᒉ") + oCOMException.Source + StringDecoder.Decode("ᒉ") + oCOMException.Message;
                int nError = GetLicSrvError(oCOMException.ErrorCode);
                if (nError != 0)
                    eClientResponse = DetermineClientResponse(oImp, nError);
            } else {
                strMessage = oException.Source + StringDecoder.Decode("ᒉ") + oException.Message;
            }

            // This always throws; the given code replaces the inner code, which is kept only in
            // the message.
            throw new SALicSrvException(oSource, nCode, eClientResponse, strMessage);
        }
        #endregion GetLicSrvExceptionStatics
    }
}
