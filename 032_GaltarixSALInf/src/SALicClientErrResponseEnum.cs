using System.ServiceModel;
using System.ServiceModel.Configuration;
using System.ServiceModel.Channels;

namespace Galtarix.SAL.Inf
{
    /// <summary>
    /// What the client should do after a license server error; SALicSrvException carries one value
    /// of it.
    /// </summary>
    [System.Reflection.Obfuscation( Exclude = true )]
    public enum SALicClientErrResponseEnum : int
    {
        /// <summary>
        /// Retry to execute the operation using the original server. This is the
        /// parameter to specify if it is desired to throw an exception to the caller.
        /// </summary>
        Retry = 0,

        /// <summary>
        /// Reset the connection and retry to execute it with the original server.
        /// This is the parameter to specify if it is desired to throw an exception to the caller.
        /// </summary>
        Reconnect,

        /// <summary>
        /// If there are multiple servers then the operation will be executed in the next
        /// available license server. The original license server will be moved to the end
        /// of the list of available license servers for a period of one day. If there is no
        /// response within the time it will be moved back to the list of available license servers. 
        /// And then the client tries to retry the operation with the next server on that
        /// list of available servers. This is the parameter to specify if it is desired to throw an
        /// exception to the caller.
        /// </summary>
        RetryNextServer,

        /// <summary>
        /// Throws an exception if there is no more available license servers. 
        /// </summary>
        ThrowIfNoAvailableServers,

        /// <summary>
        /// Throw the exception.
        /// </summary>
        Throw
    }
}
