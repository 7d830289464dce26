// Stand-in for the CAD system: its analytics log, which is off here (nothing is sent).
namespace Autodesk.AutoCAD.Internal
{
    public static class ADPUtil
    {
        public static void logData(string eventName, System.Collections.Generic.Dictionary<string, string> data)
        {
        }
    }
}
