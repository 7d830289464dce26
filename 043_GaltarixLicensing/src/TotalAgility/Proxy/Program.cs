/*
 * Chooses how the proxy process runs from its command line. With a single "-runlocally" argument
 * it hosts the service in the console until the host's stop handle is signalled. With a single
 * "-stopservice" argument it sets the named stop event and exits. Any other arguments, including
 * none, hand a ProxyWindowsService to the service control manager. Exceptions escaping these paths
 * are logged and give exit code -1.
 */
using System;
using System.Security.AccessControl;
using System.ServiceProcess;
using System.Threading;
using Galtarix.Licensing.TotalAgility.ProxyCommon.Logging;

namespace Galtarix.Licensing.TotalAgility.Proxy
{
    internal static class Program
    {
        private const string RunLocally = "-runlocally";
        private const string StopService = "-stopservice";
        private static readonly Logger Logger = Logger.GetAssemblyLogger<ProxyWindowsService>();

        private static int Main(string[] args)
        {
            var exitCode = 0;

            try
            {
                // Both switches match only when exactly one argument is given, ignoring case, so
                // "-runlocally x" falls through to running as a Windows service.
                if (args.Length == 1 && args[0].Equals(RunLocally, StringComparison.OrdinalIgnoreCase))
                {
                    RunServiceLocally();
                    return exitCode;
                }

                if (args.Length == 1 && args[0].Equals(StopService, StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        // Modify rights are enough for Set, so the event is opened with just
                        // those.
                        var stopServiceEvent =
                            EventWaitHandle.OpenExisting(
                                ProxyServiceHost.StopEventName,
                                EventWaitHandleRights.Modify);
                        stopServiceEvent.Set();
                        Console.WriteLine("TotalAgility Service shut down.");
                    }
                    catch (WaitHandleCannotBeOpenedException)
                    {
                        Console.WriteLine("Cannot stop TotalAgility Service. Is service running?");
                    }
                    catch (UnauthorizedAccessException ex)
                    {
                        Console.WriteLine("Cannot stop TotalAgility Service. This application should be run with admin rights. " + ex.Message);
                    }

                    // The exit code stays 0 even when the event could not be opened or set; only
                    // the console message tells the outcome.
                    return exitCode;
                }

                var servicesToRun = new ServiceBase[]
                    {
                        new ProxyWindowsService()
                    };
                ServiceBase.Run(servicesToRun);
            } 
            catch (Exception ex)
            {
                Logger.LogError("Error in Galtarix.Licensing.TotalAgility.Proxy.Main. {0}", ex.ToString());
                exitCode = -1;
            }

            return exitCode;
        }

        private static void RunServiceLocally()
        {
            using (Logger.StartNewActivity("RunServiceLocally"))
            {
                var service = new ProxyServiceHost();

                try
                {
                    service.StartService();
                    // Blocks until the host's stop handle is signalled, then stops the host; the
                    // finally block disposes it even if StartService throws.
                    service.GetStopHandle().WaitOne();
                    service.Stop();
                }
                finally
                {
                    service.Dispose();
                }
            }
        }
    }
}
