namespace Galtarix.ACService
{
    /// <summary>
    /// A service that the capture service host starts and stops.
    /// </summary>
    public interface IService
    {
        void Start();

        void Stop();
    }
}
