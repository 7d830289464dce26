/*
 * Exception the web-service clients throw when an HTTP call returns a status other than 200 OK,
 * keeping the HttpWebResponse for the caller to inspect.
 */
using System;
using System.Runtime.Serialization;

namespace Autodesk.AutoCAD.WebServices.Clients
{
    [Serializable]
    public class HttpWebRequestException : Exception
    {
        public System.Net.HttpWebResponse Response { get; private set; }

        public HttpWebRequestException()
            : base()
        {
        }

        public HttpWebRequestException(System.Net.HttpWebResponse response)
            : base()
        {
            this.Response = response;
        }

        /// <summary>
        /// Serialization constructor; Response stays null here.
        /// </summary>
        protected HttpWebRequestException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        { }
    }
}
