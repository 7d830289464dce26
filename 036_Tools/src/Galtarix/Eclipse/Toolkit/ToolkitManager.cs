using System;
using System.Diagnostics;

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
            Process[] processes = Process.GetProcessesByName(c_VrsServerProcess);
            foreach (Process process in processes)
            {
                process.Dispose();
            }
            return processes.Length > 0;
        }
    }
}
