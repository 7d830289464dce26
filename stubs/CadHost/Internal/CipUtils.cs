// Stand-in for the CAD system: its usage-data (telemetry) channel, a service not rebuilt: a waypoint
// that a plug-in reaches is written to the command line with its attributes instead of being sent.
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.Internal
{
    public sealed class CipUtils
    {
        private static readonly CipUtils instance = new CipUtils();

        private CipUtils()
        {
        }

        public static CipUtils Instance() => instance;

        public bool IsOperational() => true;

        public void WaypointReachedWithAttributes(string name, string description, IDictionary<string, string> attributes)
        {
            string text = "[waypoint " + name + (attributes == null ? "" : string.Concat(attributes.Select(a => " " + a.Key + "=" + a.Value))) + "]";
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n" + text);
        }

        /// <summary>A ribbon button's command (part 048): not logged.</summary>
        public void LogRibbonItemCommandExecute(string command, string tabName, string panelName, bool contextual, int dockState, string extra)
        {
        }
    }
}
