namespace Galtarix.ACService
{
    /// <summary>
    /// A service module of the capture service host: the host hands it the host's logs in Init,
    /// then starts and stops it; the other members describe the service to the host.
    /// </summary>
    public interface IAscentCaptureService : IService
    {
        void Init(IServiceUtil oServiceUtil);

        /// <summary>Messages of the resources that keep the service from running, or null.</summary>
        string[] ValidateErrorResources();

        /// <summary>Messages of the resources that the service lacks but can run without, or null.</summary>
        string[] ValidateWarningResources();

        string DisplayName { get; }

        long HelpID { get; }

        /// <summary>The service's key below the host's settings.</summary>
        string Key { get; }

        string Protocol { get; }

        /// <summary>Keys of the services that must run first, or null.</summary>
        string[] Dependencies { get; }

        bool RequiredLogonUser { get; }

        RequiredResource[] RequiredResources { get; }
    }
}
