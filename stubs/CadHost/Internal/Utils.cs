// Stand-in for the CAD system: the host's internal helpers that plug-ins call: the recover modes of
// opening a drawing, the status bar's progress meter (written to the command line), viewport visual
// styles and views (there is no screen: zoom, pan and orbit are told on the command line).
using System;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>While set, drawings are opened by RECOVERALL.</summary>
        internal static bool RecoverAllMode { get; private set; }

        /// <summary>While set, the next drawing opened is recovered: what can't be read is left out and written to its audit log.</summary>
        internal static bool RecoverRequestedMode { get; private set; }

        public static void SetRecoverAllMode(bool mode)
        {
            RecoverAllMode = mode;
        }

        public static void SetRecoverRequestedMode(bool mode)
        {
            RecoverRequestedMode = mode;
        }
    }
}
