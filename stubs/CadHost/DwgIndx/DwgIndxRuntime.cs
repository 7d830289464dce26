// Stand-in for the CAD system's drawing-indexing runtime: its start and end in a process of its own.
// The stand-in keeps the host services that it was started with.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DwgIndx
{
    public static class DwgIndxRuntime
    {
        internal static HostApplicationServices Host { get; private set; }

        public static void Initialize(HostApplicationServices host) => Host = host;

        public static void Terminate() => Host = null;
    }
}
