/*
 * Runs xperf from the Windows Performance Toolkit folder to stop the loggers listed in a Config
 * and merge their output into one ETL file. StopRegisteredLoggers builds the argument string and
 * ExecuteXperfWithArgs runs it. The per-logger files are deleted only after xperf reports success.
 */
using PerfMonAgent.DataContract;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Logging=PerfMonAgent.Utility.Logging;

namespace PerfMonAgent.Utility
{
    static class XPerf
    {
        public static bool ExecuteXperfWithArgs(string args, int timeout = 30000)
        {
            try
            {
                string xperfExecDir = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) + "\\Windows Kits\\10\\Windows Performance Toolkit";
                // First throws when xperf.exe is not in the folder, and the catch below turns that
                // into false.
                string xperfExecutable = Directory.GetFiles(xperfExecDir, "xperf.exe", SearchOption.TopDirectoryOnly).First();
                ProcessStartInfo psi = new ProcessStartInfo(xperfExecutable, args) { UseShellExecute = false, CreateNoWindow = true, WorkingDirectory = xperfExecDir };
                Logging.TraceMessage("Executing " + xperfExecutable + args);
                var process = Process.Start(psi);
                // The timeout is in milliseconds, 30000 by default. A process still running after
                // it is killed and counts as failure; otherwise only exit code 0 counts as
                // success.
                process.WaitForExit(timeout);
                if (!process.HasExited)
                {
                    Logging.TraceMessage("Timeout waiting to start " + xperfExecutable);
                    process.Kill();
                    return false;
                }
                else
                {
                    Logging.TraceMessage("Exited with code " + process.ExitCode + " " + xperfExecutable);
                    return process.ExitCode == 0;
                }
            }
            catch (Exception ex)
            {
                Logging.ReportException(ex);
                return false;
            }
        }

        public static string StopRegisteredLoggers(Config config, string etlFileName, int timeout)
        {
            Logging.TraceMessage("Stopping registered loggers");
            if (etlFileName == null)
                etlFileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            try
            {
                StringBuilder sb = new StringBuilder();
                foreach (var setting in config.LoggerSettings.Settings)
                {
                    // Each logger adds one -stop, with its name when its Arg uses
                    // $(ThisLoggerName) and with nothing otherwise. A setting "A" with the
                    // placeholder followed by one without gives " -stop A -stop  -d "<etl>"".
                    string arg = setting.Arg.Contains("$(ThisLoggerName)") ? setting.Name : "";
                    sb.AppendFormat(" -stop {0}", arg);
                }

                sb.AppendFormat(" -d \"{0}\"", etlFileName);

                if (!ExecuteXperfWithArgs(sb.ToString(), timeout))
                    return null;
            }
            catch (Exception ex)
            {
                Logging.ReportException(ex);
                return null;
            }

            // A file that cannot be deleted is logged and skipped, so the remaining files are
            // still removed.
            foreach (var setting in config.LoggerSettings.Settings)
            {
                try
                {
                    Logging.TraceMessage("Deleting file " + setting.LogFileName);
                    File.Delete(setting.LogFileName);
                }
                catch (Exception ex)
                {
                    Logging.ReportException(ex);
                }
            }

            return etlFileName;
        }
    }
}
