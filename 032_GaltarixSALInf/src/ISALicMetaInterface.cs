/*
 * Exposes a single operation, GetServerVersion, which answers an HTTP GET with a JSON-formatted
 * string.
 */
using System.ServiceModel.Web;
using System.ServiceModel;

namespace Galtarix.SAL.Inf
{
    [System.Reflection.Obfuscation( Exclude = true )]
    [ServiceContract( Namespace = "http://Server.SAL.Galtarix.com" )]
    public interface ISALicMetaInterface
    {
        [WebGet(ResponseFormat=WebMessageFormat.Json)]
        [OperationContract]
        string GetServerVersion();

    }

}
