/*
 * A plain data-contract copy of a SALicSrvException, so that its details can cross WCF as a ref
 * parameter or a fault. The constructor snapshots the already-formatted Message and the computed
 * Source and StackTrace. The Reconnect default applies only to instances made with the
 * parameterless constructor.
 */
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [DataContract(Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0")]
    [System.Reflection.Obfuscation(Exclude = true)]
    public class SALicSrvExceptionWcf
    {
        [DataMember]
        public int Error;
        [DataMember]
        public object[] MessageArguments;
        [DataMember]
        public string ModuleID = "", Message = "", Source = "", StackTrace = "";
        [DataMember]
        public SALicClientErrResponseEnum ClientResponse = SALicClientErrResponseEnum.Reconnect;

        public SALicSrvExceptionWcf(SALicSrvException ex)
        {
            Message = ex.Message;
            Source = ex.Source;
            StackTrace = ex.StackTrace;
            MessageArguments = ex.MessageArguments;
            Error = ex.Error;
            ModuleID = ex.ModuleID;
            ClientResponse = ex.ClientResponse;
        }

        public SALicSrvExceptionWcf()
        { }

        public SAException ToSAException()
        {
            // The rebuilt SAException has no inner exception. Its StackTrace is not carried over,
            // because no constructor argument accepts it.
            return new SAException(ModuleID, Source, Error, Message, MessageArguments, null);
        }
    }
}
