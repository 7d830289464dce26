using Galtarix.VRS.Administration.Console.Tools;

namespace Galtarix.VRS.Administration.Console.VRSRepository
{
    /// <summary>
    /// The console's link to the shared profile repository, which is the shared folder of the
    /// installation that the panels copy profiles and training data from. It keeps no connection
    /// open; Initialize and Terminate mark the console's use of it in the log.
    /// </summary>
    public class VRSRepositoryServiceProxy
    {
        protected VRSRepositoryServiceProxy()
        {
        }

        public static VRSRepositoryServiceProxy CreateInstance()
        {
            return new VRSRepositoryServiceProxy();
        }

        public void Initialize(InstallationType installType)
        {
            LogManager.GetInstance().Log(this, "Repository opened for a " + installType + " installation");
        }

        public void Terminate()
        {
            LogManager.GetInstance().Log(this, "Repository closed");
        }
    }
}
