// Stand-in for the CAD system: what its command line is running. A command typed at another command's
// prompt ('NAME) runs transparently inside it (see the runner).
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.Internal
{
    public class CommandLineMonitorServices
    {
        private static readonly CommandLineMonitorServices instance = new CommandLineMonitorServices();

        public static CommandLineMonitorServices Instance()
        {
            return instance;
        }

        /// <summary>True when the current command runs inside another command.</summary>
        public bool IsCurrentCommandTransparent()
        {
            return CadHost.Runner.RunningCommands.Count > 1;
        }

        /// <summary>The document's command line (its editor), or null for no document.</summary>
        public object GetCommandLineMonitor(Document document)
        {
            return document?.Editor;
        }

        /// <summary>There is one language here: the local name is the global one.</summary>
        public string GetLocalCommandName(string globalName)
        {
            return globalName;
        }
    }
}
