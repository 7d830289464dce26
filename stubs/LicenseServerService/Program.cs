// Start of the stand-in for the hosting platform's licence service:
// LicenseServerService.exe [-port N] serves on http://127.0.0.1:N/LicenseServerService (port 8088
// when none is given) until Enter or the end of standard input.
using System;
using System.ServiceModel;
using System.ServiceModel.Description;
using Galtarix.Licensing;

namespace Galtarix.Licensing.StandIn
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port = 8088;
            if (args.Length == 2 && args[0] == "-port" && int.TryParse(args[1], out port) || args.Length == 0)
            {
                var address = new Uri(string.Format("http://127.0.0.1:{0}/LicenseServerService", port));
                using (var host = new ServiceHost(new LicenseServerService()))
                {
                    host.AddServiceEndpoint(typeof(ILicenseServerService), new BasicHttpBinding(), address);
                    // Mono's WCF sends a refusal's reason only with the exception details.
                    host.Description.Behaviors.Find<ServiceDebugBehavior>().IncludeExceptionDetailInFaults = true;
                    host.Open();
                    Console.WriteLine("Licence service stand-in on {0}; press Enter to stop.", address);
                    Console.ReadLine();
                }
                return 0;
            }

            Console.Error.WriteLine("Usage: LicenseServerService.exe [-port N]");
            return 2;
        }
    }
}
