// Replacement for the cloud-drive connector's SDK: the errors it raises.
using System;

namespace Autodesk.DesktopConnector.API
{
    public class ApiException : Exception
    {
        public ApiException(string message) : base(message) { }
    }

    /// <summary>No drive folder is configured (DESKTOP_CONNECTOR_DRIVE is not set).</summary>
    public class DesktopConnectorNotInstalledException : Exception
    {
        public DesktopConnectorNotInstalledException() : base("The connector is not installed.") { }
    }

    /// <summary>The configured drive folder is not there.</summary>
    public class DesktopConnectorNotRunningException : Exception
    {
        public DesktopConnectorNotRunningException() : base("The connector is not running.") { }
    }

    public class DesktopConnectorForcedUpdateException : Exception { }

    public class DesktopConnectorRequiresUpdateException : Exception { }

    public class DesktopConnectorApiRequiresUpdateException : Exception { }
}
