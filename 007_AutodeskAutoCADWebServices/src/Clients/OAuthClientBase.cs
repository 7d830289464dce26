/*
 * Base for the RaaS and S3 clients. CreateSignedRequest builds an HttpWebRequest for a URL plus
 * optional query parameters, sets the verb, and adds a bearer Authorization header from
 * WSUtils.GetO2tk; subclasses use it for their calls to the render service. ConsumerKey and
 * ConsumerSecret are static values assigned by ServiceConfigurator.
 */
namespace Autodesk.AutoCAD.WebServices.Clients
{
    using Autodesk.AutoCAD.Internal;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.Runtime.CompilerServices;
    using System.Web;

    public abstract class OAuthClientBase
    {
        protected OAuthClientBase()
        {
        }

        protected static HttpWebRequest CreateSignedRequest(HttpMethod httpMethod, string url, Dictionary<string, string> parameters = null)
        {
            if (url == null)
            {
                throw new ArgumentNullException("url");
            }
            UriBuilder uriBuilder = new UriBuilder(url);
            if ((parameters != null) && (parameters.Count > 0))
            {
                // This replaces any query already in url. For example, {"host","s3"} gives
                // host=s3, and values are inserted as given.
                uriBuilder.Query = string.Join(",", (from kv in parameters select kv.Key + "=" + kv.Value).ToArray<string>());
            }
            HttpWebRequest request = WebRequest.Create(uriBuilder.Uri) as HttpWebRequest;
            request.Method = httpMethod.ToString().ToUpperInvariant();
            string o2tk = WSUtils.GetO2tk("data:write data:create");
            // A null or empty token stops the request before any header is added.
            if (string.IsNullOrEmpty(o2tk))
            {
                throw new ArgumentNullException("token");
            }
            request.Headers.Add("Authorization", "Bearer " + o2tk);
            return request;
        }

        public static string ConsumerKey { get; set; }

        public static string ConsumerSecret { get; set; }
    }
}
