// Stand-in for the local automation engine (Das.Local) that part 017's launcher starts and talks to over
// WebSocket: a whole engine, not rebuilt. It takes the launcher's command line, listens on 127.0.0.1 at the
// port of --urls, runs each posted work item (its "get" inputs read, its "put" outputs written) and reports
// its status, and ends itself after --IdleTimeout with no connection and no work item.
using System;
using System.Collections.Generic;
using System.Net;
using System.Threading;
using WebSocketSharp.Server;

namespace DasLocal
{
    static class Program
    {
        public static string ApiKey = "";
        public static TimeSpan JobTimeout = TimeSpan.FromMinutes(30);
        /// <summary>How long the engine's run of a work item takes here (DasLocalStandInRunTime, default none).</summary>
        public static TimeSpan RunTime = TimeSpan.Zero;
        public static int Busy;
        static DateTime s_LastBusy = DateTime.Now;

        public static void Touch(int change)
        {
            Interlocked.Add(ref Busy, change);
            s_LastBusy = DateTime.Now;
        }

        static int Main(string[] args)
        {
            var options = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < args.Length; i++)
            {
                int eq = args[i].IndexOf('=');
                if (args[i] == "--urls" && i + 1 < args.Length)
                    options["urls"] = args[++i];
                else if (args[i].StartsWith("--") && eq > 0)
                    options[args[i].Substring(2, eq - 2)] = args[i].Substring(eq + 1).Trim('"');
            }
            if (!options.TryGetValue("urls", out string url) || !Uri.TryCreate(url, UriKind.Absolute, out Uri uri))
            {
                Console.Error.WriteLine("usage: Das.Local --ApiKey=KEY [--IdleTimeout=T] [--JobTimeout=T] --urls http://localhost:PORT");
                return 2;
            }
            options.TryGetValue("ApiKey", out ApiKey);
            TimeSpan idleTimeout = options.TryGetValue("IdleTimeout", out string idle) ? TimeSpan.Parse(idle) : TimeSpan.FromSeconds(30);
            if (options.TryGetValue("JobTimeout", out string job))
                JobTimeout = TimeSpan.Parse(job);
            TimeSpan.TryParse(Environment.GetEnvironmentVariable("DasLocalStandInRunTime"), out RunTime);

            var server = new WebSocketServer(IPAddress.Loopback, uri.Port);
            server.AddWebSocketService<Connection>("/");
            server.Start();
            Console.WriteLine($"Das.Local listening on ws://127.0.0.1:{uri.Port}");
            while (Volatile.Read(ref Busy) > 0 || DateTime.Now - s_LastBusy < idleTimeout)
                Thread.Sleep(200);
            Console.WriteLine("Das.Local idle, stopping");
            server.Stop();
            return 0;
        }
    }
}
