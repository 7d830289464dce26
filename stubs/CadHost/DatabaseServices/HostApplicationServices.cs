// Stand-in for the CAD system: the host's services that plug-ins query (product name).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class HostApplicationServices
    {
        public static HostApplicationServices Current { get; } = new HostApplicationServices();

        public string Product => "CadHost";
    }
}
