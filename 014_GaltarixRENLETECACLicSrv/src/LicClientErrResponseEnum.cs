using System.Management;
using System.ServiceProcess;
using Microsoft.Win32;
using System.Resources;
using System.Configuration.Install;             // For Install/Uninstall
using System.Security.Principal;
using System.Net.Sockets;
using System.Security.AccessControl;

using Galtarix.RENLETEC.Error;
using Galtarix.SAL;
using Galtarix.SAL.Server;
using Galtarix.ACService;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.RENLETEC.ACLicSrv {
    /// <summary>
    /// Numeric values are fixed per member, so callers that store or compare the numbers depend on
    /// them staying as they are.
    /// </summary>
    public enum LicClientErrResponseEnum
    {
        Retry = 0,
        Reconnect = 1,
        RetryNextServer = 2,
        /// <summary>
        /// Unlike RetryNextServer, this stops at the current server instead of moving on to
        /// another.
        /// </summary>
        ThrowIfNoAvailableServers = 3, //Will throw specific error without try to another server
        Throw = 4 // Will throw error because other users may be using installed service
    }
}
