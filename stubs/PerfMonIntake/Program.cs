// Start of the stand-in for the performance intake and error-report web services that part 022 calls:
// PerfMonIntake.exe [-port N] [-data DIR] serves both on http://127.0.0.1:N/ (port 8095 when none is given)
// until Enter or the end of standard input, and prints each request on standard output. DIR (the folder
// IntakeData beside the program when none is given) holds XperfArgs.json (the loggers handed out),
// Plugins.txt (the newest version of each plug-in) and the uploaded reports (reports/<id>/).
using System;
using System.IO;
using System.Net;

namespace PerfMonIntake
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port = 8095;
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IntakeData");
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "-port" && int.TryParse(args[i + 1], out port)) continue;
                if (args[i] == "-data") { data = args[i + 1]; continue; }
                Console.Error.WriteLine("usage: PerfMonIntake.exe [-port N] [-data DIR]");
                return 2;
            }
            if (args.Length % 2 != 0)
            {
                Console.Error.WriteLine("usage: PerfMonIntake.exe [-port N] [-data DIR]");
                return 2;
            }
            var listener = new HttpListener();
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            var service = new IntakeService(data, port);
            listener.BeginGetContext(service.Next, listener);
            Console.WriteLine("Serving on http://127.0.0.1:{0}/ from {1}; Enter stops.", port, data);
            Console.ReadLine();
            listener.Close();
            return 0;
        }
    }
}
