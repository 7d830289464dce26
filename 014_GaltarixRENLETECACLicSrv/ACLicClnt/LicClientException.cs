using System;
using Galtarix.SAL.Inf;

namespace Galtarix.RENLETEC.ACLicClnt
{
    /// <summary>
    /// A licence request that failed: the server's refusal with its error code, or the client's
    /// own error (7004 when no licence server answers).
    /// </summary>
    public class LicClientException : Exception
    {
        public LicClientException(int nError, string strMessage, Exception oInnerException)
            : base(strMessage, oInnerException)
        {
            Error = nError;
        }

        internal LicClientException(SALicSrvExceptionWcf oRefusal)
            : this(oRefusal.Error, oRefusal.Message, null)
        {
            ClientResponse = oRefusal.ClientResponse;
        }

        public int Error { get; }

        /// <summary>What the server advises the client to do about a refusal.</summary>
        public SALicClientErrResponseEnum ClientResponse { get; } = SALicClientErrResponseEnum.Throw;
    }
}
