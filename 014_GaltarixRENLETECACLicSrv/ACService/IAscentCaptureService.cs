namespace Galtarix.ACService
{
    /// <summary>
    /// A service module of the capture service host: the host hands it the host's logs in Init,
    /// then starts and stops it.
    /// </summary>
    public interface IAscentCaptureService : IService
    {
        void Init(IServiceUtil oServiceUtil);

        string DisplayName { get; }
    }
}
