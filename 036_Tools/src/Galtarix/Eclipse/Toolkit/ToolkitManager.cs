using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Galtarix.Eclipse.Toolkit
{
    public static class ToolkitManager
    {
        private const string c_VrsServerProcess = "VrsServer";

        /// <summary>
        /// True while a VRS server process runs on this machine.
        /// </summary>
        public static bool VrsActive()
        {
            Process[] processes = Process.GetProcesses();
            bool active = processes.Any(IsVrsServer);
            foreach (Process process in processes)
            {
                process.Dispose();
            }
            return active;
        }

        /// <summary>
        /// The worker runs as VrsServer, or under Mono (started as "mono VrsServer.exe") as the runtime,
        /// whose first argument that is no option is the worker's program.
        /// </summary>
        private static bool IsVrsServer(Process process)
        {
            try
            {
                if (process.ProcessName == c_VrsServerProcess)
                {
                    return true;
                }
                string[] args = File.ReadAllText("/proc/" + process.Id + "/cmdline").Split('\0');
                string program = args.Skip(1).FirstOrDefault(arg => !arg.StartsWith("-"));
                return Path.GetFileName(args[0]).StartsWith("mono") && program != null
                    && Path.GetFileNameWithoutExtension(program) == c_VrsServerProcess;
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is InvalidOperationException)
            {
                return false;
            }
        }
    }
}
