// Stand-in for the CAD system: the host's services that plug-ins query (product name, the drawing
// that commands work on).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class HostApplicationServices
    {
        public static HostApplicationServices Current { get; } = new HostApplicationServices();

        /// <summary>The database of the active document.</summary>
        public static Database WorkingDatabase => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;

        public string Product => "CadHost";

        /// <summary>The host's key under HKEY_CURRENT_USER, where plug-ins keep their settings.</summary>
        public string UserRegistryProductRootKey => @"Software\CadHost";

        /// <summary>The host's key under HKEY_LOCAL_MACHINE (release and language after the colon).</summary>
        public string MachineRegistryProductRootKey => @"Software\CadHost\R25.1:409";
    }
}
