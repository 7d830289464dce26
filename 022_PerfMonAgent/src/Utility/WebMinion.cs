/*
 * Sends one web request using the current user's default credentials, which are also given to the
 * proxy. The outcome comes back as a ReturnCode, and the response is handed back through the out
 * parameter.
 */
using System;
using System.Net;

namespace PerfMonAgent.Utility
{
    class WebMinion
    {
        public ReturnCode GetResponse(Uri uri, out WebResponse response)
        {
            //Add TLS 1.2 to the allowed security protocols.
            ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
            
            response = null;
            var request = WebRequest.Create(uri);
            request.UseDefaultCredentials = true;
            if (request.Proxy != null)
            {
                request.Proxy.Credentials = CredentialCache.DefaultCredentials;
            }
            try
            {
                response = request.GetResponse();
            }
            catch (WebException exWeb)
            {
                // Only a protocol error with status 407 becomes a return code. Every other failure
                // is rethrown, so callers get kOk, kProxyAuthenticationRequired or an exception.
                if (exWeb.Status == WebExceptionStatus.ProtocolError)
                {
                    HttpWebResponse hWebResponse = (HttpWebResponse)exWeb.Response;
                    if (hWebResponse != null)
                    {
                        if (hWebResponse.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                        {
                            return ReturnCode.kProxyAuthenticationRequired;
                        }
                    }
                }
                throw exWeb;
            }
            return ReturnCode.kOk;
        }
    }
}
