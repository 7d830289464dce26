using System;
using System.Linq;
using System.Threading;
using Galtarix.RENLETEC.ACLicSrv;
using Mono.Unix;
using Mono.Unix.Native;

namespace Galtarix.ACService
{
    /// <summary>
    /// The capture service host's start for the licensing service: creates the service module,
    /// hands it the host's logs, starts it and stops it on Enter, SIGINT or SIGTERM.
    /// </summary>
    internal static class Program
    {
        private static void Main()
        {
            int nExitCode = Run();
            // Mono (6.8) can deadlock when its shutdown overlaps the last callback of the stopped
            // remoting listener: that callback gets a moment to end first.
            Thread.Sleep(300);
            Environment.Exit(nExitCode);
        }

        private static int Run()
        {
            IServiceUtil oServiceUtil = new ServiceUtil("ACLicSrv");
            IAscentCaptureService oService = new LicServer();
            oService.Init(oServiceUtil);
            try
            {
                oService.Start();
            }
            catch (Exception e)
            {
                oServiceUtil.WriteEventLogEntryWarning(e.Message);
                return 1;
            }
            Console.WriteLine(oService.DisplayName + " started; press Enter to stop.");
            WaitForStop();
            // Stop runs on a thread of its own, as a service control manager runs it: Mono's ServiceHost leaves
            // a completed ambient transaction on the thread that opened it, where the volume report's last
            // write would fail.
            Thread oStop = new Thread(oService.Stop);
            oStop.Start();
            oStop.Join();
            Console.WriteLine(oService.DisplayName + " stopped.");
            return 0;
        }

        /// <summary>
        /// Returns on a line from standard input or on SIGINT/SIGTERM; the end of standard input
        /// (a start without a console) leaves only the signals.
        /// </summary>
        private static void WaitForStop()
        {
            bool bEnter = false;
            new Thread(() => bEnter = Console.ReadLine() != null) { IsBackground = true }.Start();
            UnixSignal[] aSignals = { new UnixSignal(Signum.SIGINT), new UnixSignal(Signum.SIGTERM) };
            while (!bEnter && !aSignals.Any(s => s.IsSet))
            {
                UnixSignal.WaitAny(aSignals, 250);
            }
            foreach (UnixSignal oSignal in aSignals)
            {
                oSignal.Dispose();
            }
        }
    }
}
