/*
 * Connects to a licence server over a WCF channel, trying the servers listed in ACConfig in their
 * order. InitWithName obtains a server key and boot GUID, and Execute sends both with every
 * operation, such as HasLicense. ClientDispose asks the server to release the key and then closes
 * the channel factory. Operations called before a successful InitWithName, or after ClientDispose,
 * throw error 7004.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Xml;
using ACLicInf;
using Galtarix.ACConfiguration;
using Galtarix.Licensing;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;

namespace Galtarix.RENLETEC.ACLicClnt
{
    /// <summary>
    /// A connection to the licence server over its WCF service. The servers come from ACConfig
    /// (//ACConfig/Services/Licensing/Service: Host, WcfPort), in their order; without an entry,
    /// this machine on the default port.
    /// </summary>
    public class LicClientConnection : IDisposable
    {
        /// <summary>
        /// Used when a Service entry has no parsable WcfPort and for the fallback to this machine.
        /// </summary>
        private const int cm_nDefaultWcfPort = 3581;
        /// <summary>
        /// Client-side code for an unreachable server or a missing connection; InitWithName treats
        /// it as a reason to try the next server.
        /// </summary>
        private const int cm_nClientNoServer = 7004;
        // The server's base address and the relative address of its service endpoint.
        private const string cm_strWcfBaseAddress = "ᓑᓝᓝᓙᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵ";
        private const string cm_strWcfEndpoint = "ᒲᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ";

        private ChannelFactory<ISALicInterface> m_oFactory;
        private ISALicInterface m_oServer;
        /// <summary>
        /// -1 means no key is held; ClientDispose only asks the server for a release when a key
        /// exists.
        /// </summary>
        private long m_lLicServerKey = -1;
        /// <summary>
        /// Filled in by the server together with the key and sent back with every Execute.
        /// </summary>
        private Guid m_oBootGuid;

        /// <summary>
        /// Connects to the first server that accepts this client under the given name. A server
        /// that cannot be reached, or that sends the client on (RetryNextServer), is skipped.
        /// </summary>
        public void InitWithName(string strName)
        {
            // Releases any earlier connection first, so a second InitWithName does not keep the
            // old key.
            ClientDispose();
            // ReadServers never returns an empty list, so every path that reaches the final throw
            // has set this.
            LicClientException oLast = null;
            foreach (KeyValuePair<string, int> oServer in ReadServers())
            {
                // Raises the reply size limit from BasicHttpBinding's default of 65536 bytes to
                // the largest int.
                m_oFactory = new ChannelFactory<ISALicInterface>(new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue },
                    new EndpointAddress(ServiceAddress(oServer.Key, oServer.Value)));
                m_oServer = m_oFactory.CreateChannel();
                SALicSrvExceptionWcf oRefusal = null;
                try
                {
                    // The server reports a refusal through oRefusal rather than as a fault, so
                    // transport failures and refusals take separate paths.
                    m_oServer.GetLicSrvKeyWithException(SALicSession.BuildHostKey(), strName, ref m_lLicServerKey, ref m_oBootGuid, ref oRefusal);
                    // On success, the factory and channel stay open for Execute.
                    if (oRefusal == null)
                        return;
                    oLast = new LicClientException(oRefusal);
                }
                catch (Exception e)
                {
                    oLast = new LicClientException(cm_nClientNoServer, e.Message, e);
                }
                ClientDispose();
                // The search only continues after a RetryNextServer advice or an unreachable
                // server. For example, if the first server is unreachable and the second refuses
                // with Throw, the second server's error is thrown.
                if (oLast.ClientResponse != SALicClientErrResponseEnum.RetryNextServer && oLast.Error != cm_nClientNoServer)
                    break;
            }
            throw oLast;
        }

        /// <summary>Whether the server's licence holds the feature.</summary>
        public bool HasLicense(int nFeatureID)
        {
            // Expects the server to return a boxed bool for this operation.
            return (bool)Execute(LicOperationEnum.HasLicense, nFeatureID);
        }

        /// <summary>Releases the connection; does nothing when there is none.</summary>
        public void ClientDispose()
        {
            // Repeated calls, and calls before any connection exists, do nothing.
            if (m_oFactory == null)
                return;
            try
            {
                // The loeDispose operation tells the server to release the key it handed out.
                if (m_lLicServerKey != -1)
                    Execute(LicOperationEnum.loeDispose);
                m_oFactory.Close();
            }
            catch (Exception)
            {
                // If the release or the close fails, Abort still tears down the factory, and the
                // fields below are reset either way.
                m_oFactory.Abort();
            }
            m_oFactory = null;
            m_oServer = null;
            m_lLicServerKey = -1;
        }

        public void Dispose()
        {
            ClientDispose();
        }

        private object Execute(LicOperationEnum eOperation, params object[] aArgs)
        {
            if (m_oServer == null)
                throw new LicClientException(cm_nClientNoServer, "No licence server connection.", null);
            object oReturn = null;
            object[] aRefArgs = null;
            SALicSrvExceptionWcf oRefusal = null;
            try
            {
                // Transport failures become error 7004, and a refusal becomes an exception that
                // keeps the server's code and advice.
                m_oServer.ExecuteWithException(m_lLicServerKey, m_oBootGuid, (int)eOperation, aArgs, ref oReturn, ref aRefArgs, ref oRefusal);
            }
            catch (Exception e)
            {
                throw new LicClientException(cm_nClientNoServer, e.Message, e);
            }
            if (oRefusal != null)
                throw new LicClientException(oRefusal);
            return oReturn;
        }

        /// <summary>The address of the server's service endpoint on a host and port.</summary>
        private static Uri ServiceAddress(string strHost, int nPort)
        {
            // The port is formatted into the decoded base, and trailing slashes are reduced to
            // one, so that the relative endpoint resolves beneath the base. Without the slash, it
            // would replace the last path segment.
            UriBuilder oBase = new UriBuilder(string.Format(StringDecoder.Decode(cm_strWcfBaseAddress), nPort).TrimEnd('/') + "/");
            // The configured host replaces whatever host the base names.
            oBase.Host = strHost;
            return new Uri(oBase.Uri, StringDecoder.Decode(cm_strWcfEndpoint));
        }

        private static List<KeyValuePair<string, int>> ReadServers()
        {
            IACConfig oConfig = new ACConfig();
            // Initialize runs before Read, which returns the configuration XML.
            oConfig.Initialize(null, null);
            XmlDocument oDoc = new XmlDocument();
            oDoc.LoadXml(oConfig.Read());
            List<KeyValuePair<string, int>> oServers = new List<KeyValuePair<string, int>>();
            foreach (XmlElement oService in oDoc.SelectNodes("//ACConfig/Services/Licensing/Service"))
            {
                int nPort;
                // A Service element without a Host attribute is skipped.
                if (oService.HasAttribute("Host"))
                    oServers.Add(new KeyValuePair<string, int>(oService.GetAttribute("Host"),
                        int.TryParse(oService.GetAttribute("WcfPort"), out nPort) ? nPort : cm_nDefaultWcfPort));
            }
            // Without any usable entry, this machine on port 3581 is the only server tried.
            if (oServers.Count == 0)
                oServers.Add(new KeyValuePair<string, int>(Environment.MachineName, cm_nDefaultWcfPort));
            return oServers;
        }
    }
}
