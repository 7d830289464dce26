/*
 * Registers a browser emulation value, parses the command line and sets up tracing. It then hands
 * the action and options to CommandDispatcher and returns that result as the process exit code.
 */
namespace PerfMonAgent
{
    using System;
    using System.Diagnostics;
    using Command;
    using Microsoft.Win32;
    using Utility;

    static class Program
    {
        [STAThread]
        static int Main()
        {
            // This per-user value is written before any BrowserForm is created, because the
            // embedded browser reads this setting for the named executable.
            Registry.SetValue("HKEY_CURRENT_USER\\SOFTWARE\\Microsoft\\Internet Explorer\\Main\\"
                    + "FeatureControl\\FEATURE_BROWSER_EMULATION", "CalreLia.exe", 10001);
            CommandLineParser args = new CommandLineParser();
            int retCode = 0;
            bool parsed = args.Parse(Environment.GetCommandLineArgs());
            // Tracing must be switched on before InitTraces, which creates the trace buffer only
            // when TraceEnabled is set.
            Logging.TraceEnabled = args.Options.ContainsKey(CommandParameter.kTrace);
            Logging.InitTraces();
            Logging.TraceMessage("Starting CalreLia process " + Process.GetCurrentProcess().Id);
            if (parsed)
            {
                retCode = CommandDispatcher.DispatchCommand(args.Action, args.Options);
            }
            else
            {
                // On a parse failure the usage command runs, its own result is ignored and the
                // exit code is forced to 1.
                CommandDispatcher.DispatchCommand(CommandAction.kUsage, null);
                retCode = 1;
            }
            Logging.TraceMessage("Stopping CalreLiaProcess " + Process.GetCurrentProcess().Id + " with code " + retCode);
            Logging.FlushTraces();
            return retCode;
        }
    }
}
