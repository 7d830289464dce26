// Stand-in for the CAD system: the start of its database runtime in a process that is not the host
// (a worker). The stand-in keeps the host services and the language that it was started with.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Runtime
{
    public static class RuntimeSystem
    {
        internal static HostApplicationServices Host { get; private set; }

        internal static int Lcid { get; private set; }

        public static void Initialize(HostApplicationServices host, int lcid)
        {
            Host = host;
            Lcid = lcid;
        }
    }
}
