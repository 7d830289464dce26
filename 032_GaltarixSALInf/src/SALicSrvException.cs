/*
 * A server-side license exception. Its text is built from a numbered resource string plus optional
 * detail, followed by the local host name formatted through the "ServerNameFormat" resource. It
 * also carries a SALicClientErrResponseEnum telling the client how to react. The module ID is
 * "SALicSrv", except for the literal-message constructor, which uses none. When built from an
 * inner exception, only that exception's message and stack trace string are kept; InnerException
 * itself stays null. The stack trace is prepended to StackTrace and serialized together with the
 * client response.
 */
using System;
using System.Text;
using System.Net;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    public class SALicSrvException : SAException
    {
        private const string cm_strPrefix = "SALicSrv";

        private const string cm_strResourceServerName = "ServerNameFormat";

        /// <summary>
        /// Every constructor overwrites this value. The Retry default remains only after
        /// deserializing a stream that lacks the entry.
        /// </summary>
        private SALicClientErrResponseEnum  m_eClientResponse = SALicClientErrResponseEnum.Retry;

        protected static string GetErrorString( int nError, string strInfo )
        {
            // If the resource ID is not found, GetString returns null, and the concatenation below
            // starts from an empty text.
            return GetErrorString( new SALicSrvRes().GetString( nError ), strInfo );
        }

        protected static string GetErrorString(string strMessage, string strInfo)
        {
            string strRet = strMessage;
            // Empty info adds no parentheses: "Key invalid" with info "abc" gives "Key invalid
            // (abc)". A null info throws NullReferenceException.
            if( strInfo.Length != 0 )
            {
                strRet += " (" + strInfo + ")";
            }
            string hostName = "";
            try
            {
                // Dns.GetHostEntry("") resolves the local machine's fully qualified name. If
                // resolution throws, the bare machine name from Dns.GetHostName is used instead.
                hostName = Dns.GetHostEntry("").HostName;
            }
            catch (Exception)
            {
                hostName = Dns.GetHostName();
            }

            // Looks up "ServerNameFormat" by name through ResourceManager.GetString(string), not
            // through the "IDS_" numeric form. The resource text must contain a {0} placeholder
            // for the host name to appear.
            strRet += String.Format(new SALicSrvRes().GetString(cm_strResourceServerName), hostName);
            return strRet;
        }

        public SALicSrvException( object oSource, int nError, SALicClientErrResponseEnum eClientResponse )
            : base( cm_strPrefix, oSource, nError, GetErrorString(nError, "") )
        {
            m_eClientResponse = eClientResponse;
        }

        public SALicSrvException( object oSource, int nError, SALicClientErrResponseEnum eClientResponse, string strInfo )
            : base( cm_strPrefix, oSource, nError, GetErrorString(nError, strInfo ) )
        {
            m_eClientResponse = eClientResponse;
        }

        public SALicSrvException( object oSource, int nError, SALicClientErrResponseEnum eClientResponse, Exception oInnerException )
            : base( cm_strPrefix, oSource, nError, oInnerException != null ? GetErrorString( nError, oInnerException.Message ) : null )
        {
            m_eClientResponse = eClientResponse;
            if ( null != oInnerException )
            {
                m_strInnerStackTrace = oInnerException.StackTrace;
            }
        }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse, string strMessage, string strInfo)
            : base("", oSource, nError, GetErrorString(strMessage, strInfo))
        {
            m_eClientResponse = eClientResponse;
        }

        //------------------------------------------------------------
        #region Serialization Implementation
        //------------------------------------------------------------
        protected SALicSrvException(SerializationInfo oInfo, StreamingContext oContext)
            : base(oInfo, oContext)
        {
            // Matches entries by name, so a stream without either entry still deserializes,
            // keeping Retry or a null inner trace.
            foreach (SerializationEntry entry in oInfo)
            {
                switch (entry.Name)
                {
                    case "m_eClientResponse":
                        m_eClientResponse = (SALicClientErrResponseEnum)oInfo.GetInt32("m_eClientResponse");
                        break;
                    case "m_strInnerStackTrace":
                        m_strInnerStackTrace = oInfo.GetString("m_strInnerStackTrace");
                        break;
                }
            }
        }

        public override void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
        {
            base.GetObjectData(oInfo, oContext);
            // The enum is written as an int, and the deserializing constructor casts it back.
            oInfo.AddValue("m_eClientResponse", (int)m_eClientResponse);
            oInfo.AddValue("m_strInnerStackTrace", m_strInnerStackTrace);
        }
        //------------------------------------------------------------
        #endregion  // Serialization Implementation
        //------------------------------------------------------------

        public SALicClientErrResponseEnum     ClientResponse { get { return m_eClientResponse; } }

        private string m_strInnerStackTrace;

        public override string StackTrace
        {
            get
            {
                if (string.IsNullOrEmpty(m_strInnerStackTrace))
                {
                    return base.StackTrace;
                }
                else
                {
                    // The inner trace comes first and this exception's trace follows directly,
                    // with no separator between them.
                    return m_strInnerStackTrace + base.StackTrace;
                }
            }
        }


    }
}
