// Stand-in for the CAD system: the host's services that plug-ins query (product name, the drawing
// that commands work on).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class HostApplicationServices
    {
        public static HostApplicationServices Current { get; } = new HostApplicationServices();

        /// <summary>The database of the active document.</summary>
        private static Database working;

        /// <summary>The drawing that the API works on: the active document's, unless one is set.</summary>
        public static Database WorkingDatabase
        {
            get => working ?? Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
            set => working = value;
        }

        public string Product => "CadHost";

        /// <summary>The host's key under HKEY_CURRENT_USER, where plug-ins keep their settings.</summary>
        public string UserRegistryProductRootKey => @"Software\CadHost";
    }
}
