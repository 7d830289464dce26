// Stand-in for the Windows Performance Toolkit's xperf.exe, for part 022. Windows' event tracing is not
// here, so no events are recorded: a session is a record in the folder xperf-sessions of the temp folder,
// and its trace file is plain text (session, providers, start and stop times). Only the forms that part
// 022 sends:
//   xperf [-start <name>] -on <providers> [-BufferSize n ...] -f <file>
//       starts a session (no -start: the kernel session "NT Kernel Logger") writing to <file>
//   xperf -stop [<name>] [-stop [<name>]]... [-d <merged file>]
//       stops each session (no name: the kernel session); with -d writes their traces into one file
// A session that is already running can't be started again, nor one that isn't running stopped.
using System;
using System.Collections.Generic;
using System.IO;

namespace EventTracing
{
    internal static class Program
    {
        private const string KernelSession = "NT Kernel Logger";
        private const int AlreadyRunning = 183;
        private const int NotRunning = 4201;

        private static readonly string SessionFolder = Path.Combine(Path.GetTempPath(), "xperf-sessions");

        private static int Main(string[] args)
        {
            Directory.CreateDirectory(SessionFolder);
            var stops = new List<string>();
            string start = null, providers = null, file = null, merged = null;
            for (int i = 0; i < args.Length; i++)
            {
                string next = i + 1 < args.Length && !args[i + 1].StartsWith("-", StringComparison.Ordinal) ? args[i + 1] : null;
                switch (args[i].ToLowerInvariant())
                {
                    case "-start": start = next; break;
                    case "-on": providers = next; break;
                    case "-f": file = next; break;
                    case "-d": merged = next; break;
                    case "-stop": stops.Add(next ?? KernelSession); break;
                    default: continue;
                }
                if (next != null)
                {
                    i++;
                }
            }
            if (providers != null && file != null)
            {
                return Start(start ?? KernelSession, providers, file, string.Join(" ", args));
            }
            if (stops.Count > 0)
            {
                return Stop(stops, merged);
            }
            Console.Error.WriteLine("usage: xperf [-start <name>] -on <providers> -f <file> | xperf -stop [<name>]... [-d <file>]");
            return 87;
        }

        private static string SessionRecord(string name)
        {
            return Path.Combine(SessionFolder, Uri.EscapeDataString(name));
        }

        private static int Start(string name, string providers, string file, string commandLine)
        {
            if (File.Exists(SessionRecord(name)))
            {
                Console.Error.WriteLine("xperf: error: " + name + ": the session is already running.");
                return AlreadyRunning;
            }
            File.WriteAllText(file, string.Format("session {0}\nproviders {1}\narguments {2}\nstarted {3:o}\n",
                name, providers, commandLine, DateTime.UtcNow));
            File.WriteAllText(SessionRecord(name), file);
            Console.WriteLine("Session " + name + " started, tracing to " + file);
            return 0;
        }

        private static int Stop(List<string> names, string merged)
        {
            int status = 0;
            var traces = new List<string>();
            foreach (var name in names)
            {
                var record = SessionRecord(name);
                if (!File.Exists(record))
                {
                    Console.Error.WriteLine("xperf: error: " + name + ": the session is not running.");
                    status = NotRunning;
                    continue;
                }
                var file = File.ReadAllText(record);
                File.AppendAllText(file, string.Format("stopped {0:o}\n", DateTime.UtcNow));
                File.Delete(record);
                traces.Add(file);
                Console.WriteLine("Session " + name + " stopped");
            }
            if (merged != null && traces.Count > 0)
            {
                using (var writer = new StreamWriter(merged))
                {
                    foreach (var trace in traces)
                    {
                        writer.Write(File.ReadAllText(trace));
                    }
                }
                Console.WriteLine("Merged " + traces.Count + " trace(s) into " + merged);
            }
            return status;
        }
    }
}
