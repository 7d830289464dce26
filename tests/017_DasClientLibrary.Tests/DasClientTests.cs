/*
 * Runs the client library end to end in a child process and checks what it printed and wrote.
 * RunCaller lays out a temporary host bundle with the engine files, starts Caller.cs in one of its
 * modes, waits for it and for the engine it started, and returns its output and working folder.
 * The remaining tests use the library directly: a disposed context must become collectable, a
 * logger must flush its queue on dispose, and a work item's JSON payload must have a fixed shape.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using Xunit;

namespace DasClientLibrary.Tests
{
    public class DasClientTests : IDisposable
    {
        /// <summary>
        /// Every temporary root made by a test, deleted with its contents when the test class is
        /// disposed.
        /// </summary>
        readonly List<string> roots = new List<string>();

        public void Dispose() => roots.ForEach(root => Directory.Delete(root, true));

        /// <summary>
        /// Runs Caller.cs under a copy of the runtime laid out as the launcher expects (engine root
        /// Host.app/Contents/Helpers/ beside the host's Contents/MacOS/), with the engine's stand-in in it.
        /// </summary>
        (string Output, string Dir) RunCaller(params string[] mode)
        {
            // A fresh root per run keeps logs, outputs and engine copies of parallel or repeated
            // runs apart.
            string root = Path.Combine(Path.GetTempPath(), "das-" + Guid.NewGuid().ToString("N"));
            string host = Path.Combine(root, "Host.app/Contents/MacOS/host"), engine = Path.Combine(root, "Host.app/Contents/Helpers/DesignAutomation/Intel64");
            roots.Add(root);
            string dir = Path.Combine(root, "work"), bin = AppDomain.CurrentDomain.BaseDirectory;
            Directory.CreateDirectory(Path.GetDirectoryName(host));
            Directory.CreateDirectory(engine);
            Directory.CreateDirectory(dir);
            // The running test process's executable becomes the host, placed at
            // Contents/MacOS/host so the launcher finds the engine folder relative to it.
            File.Copy(Process.GetCurrentProcess().MainModule.FileName, host);
            foreach (string file in new[] { "Das.Local.exe", "websocket-sharp.dll", "Newtonsoft.Json.dll" })
                File.Copy(Path.Combine(bin, file), Path.Combine(engine, file));
            // The engine is also copied without its extension, so it can be found under either
            // name.
            File.Copy(Path.Combine(bin, "Das.Local.exe"), Path.Combine(engine, "Das.Local"));
            // Only a.dwg and c.dwg exist; b's missing drawing is what drives its failure.
            File.WriteAllText(Path.Combine(dir, "a.dwg"), "drawing a");
            File.WriteAllText(Path.Combine(dir, "c.dwg"), "drawing c");

            // Binding to port 0 lets the system pick a free port, which is read and released for
            // the engine to use.
            var free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            // The host runs the test assembly as Caller's program, with the working folder and the
            // mode words as its arguments.
            var start = new ProcessStartInfo(host, $"\"{Path.Combine(bin, "017_DasClientLibrary.Tests.exe")}\" \"{dir}\" {string.Join(" ", mode)}")
            {
                UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = root,
            };
            // TMPDIR points into root, which is where the launcher log search below looks.
            start.EnvironmentVariables["TMPDIR"] = root;
            start.EnvironmentVariables["DasLoalPreferredPort"] = port.ToString();
            // Short idle and run times keep each run to seconds; the engine stops itself two
            // seconds after going idle.
            start.EnvironmentVariables["DasLocalIdleTimeout"] = "00:00:02";
            start.EnvironmentVariables["DasLocalStandInRunTime"] = "00:00:04";   // c still runs when it is cancelled
            start.EnvironmentVariables["DasLocalLogging"] = "1";
            using (var caller = Process.Start(start))
            {
                // Standard output is read to its end before waiting, so a full pipe cannot block
                // the child.
                string output = caller.StandardOutput.ReadToEnd();
                Assert.True(caller.WaitForExit(120000));
                // The engine ends itself when idle; its id is in the launcher's log name.
                foreach (string log in Directory.GetFiles(root, "das.launcher-*.log"))
                    try { Process.GetProcessById(int.Parse(Regex.Match(log, @"-(\d+)\.log$").Groups[1].Value)).WaitForExit(15000); }
                    catch (ArgumentException) { }
                // The output is the failure message, so a timeout shows what the caller printed.
                Assert.True(caller.ExitCode == 0, output);
                return (output, dir);
            }
        }

        [Fact]
        public void TwoWorkItemsRunAndAThirdIsCancelled()
        {
            var (output, dir) = RunCaller();
            string[] lines = output.Split('\n');
            // Single demands exactly one line with the prefix, so a repeated or missing callback
            // fails the test.
            string Line(string start) => lines.Single(l => l.StartsWith(start));

            // a: pending with its job id, its PDF and JSON outputs written, success.
            string jobId = Regex.Match(Line("a OnPending"), @"^a OnPending (\w+) ").Groups[1].Value;
            Assert.Matches("^[0-9a-f]{32}$", jobId);
            Assert.Contains("\"url\":\"" + Path.Combine(dir, "a.pdf") + "\"", Line("a OnOutputFileReady"));
            Assert.Equal("drawing a", File.ReadAllText(Path.Combine(dir, "a.pdf")));
            Assert.Contains("a.json", Line("a OnOutputJsonReady"));
            JsonNode report = JsonNode.Parse(File.ReadAllText(Path.Combine(dir, "a.json")));
            // The JSON report must carry the same job id the OnPending line showed.
            Assert.Equal((jobId, "PlotToPdf"), (report["id"].GetValue<string>(), report["activityId"].GetValue<string>()));
            Assert.Contains("\"status\":\"success\"", Line("a OnSuccess"));
            Assert.Contains("a OnComplete", output);

            // b: its drawing is missing: the engine's failure reaches OnFailure, then OnComplete; no output.
            Assert.Contains("input 'HostDwg' not found", Line("b OnFailure"));
            Assert.Contains("b OnComplete", output);
            Assert.False(File.Exists(Path.Combine(dir, "b.pdf")));

            // c: cancelled while it ran: the context had dropped it, so only the host's notifier hears it; nothing written.
            Assert.Contains("c OnPending", output);
            Assert.Contains("c notified eCancelled", output);
            Assert.DoesNotContain("c OnComplete", output);
            Assert.False(File.Exists(Path.Combine(dir, "c.pdf")));
            Assert.EndsWith("done", output.Trim());
        }

        [Fact]
        public void NativeHostSubmitsAndCancelsWithUtf8StringsAndStatusCodes()
        {
            var (output, dir) = RunCaller("native");
            // Cuts each native line after its status code: for "n1 native 3 {...}", the search for
            // a space starts just past " native ", giving "n1 native 3".
            var codes = output.Split('\n').Where(l => l.Contains(" native ")).Select(l => l.Substring(0, l.IndexOf(' ', l.IndexOf(" native ") + 8))).ToList();
            // Compares status codes in the order they arrived; n1 gets three codes and n2,
            // cancelled, two.
            Assert.Equal(new[] { "n1 native 3", "n1 native 5", "n1 native 7" }, codes.Where(c => c.StartsWith("n1")));
            Assert.Equal(new[] { "n2 native 3", "n2 native 8" }, codes.Where(c => c.StartsWith("n2")));
            Assert.Equal("drawing a", File.ReadAllText(Path.Combine(dir, "n1.pdf")));
            Assert.False(File.Exists(Path.Combine(dir, "n2.pdf")));
        }

        [Fact]
        public void AnItemWhoseEngineEndsIsSentAgainToANewEngine()
        {
            var (output, dir) = RunCaller("restart");
            // Multiline makes ^ match at every line start, so both OnPending lines from the old
            // and the new engine are counted.
            Assert.Equal(2, Regex.Matches(output, "^a OnPending", RegexOptions.Multiline).Count);
            Assert.Contains("a OnComplete", output);
            Assert.Equal("drawing a", File.ReadAllText(Path.Combine(dir, "a.pdf")));
        }

        /// <summary>
        /// Not inlined, so the context reference lives only in this frame and is gone once the
        /// method returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static WeakReference UsedAndDisposed()
        {
            var context = new DasClientContext();
            // The context is used before disposal, so the test covers a context the host has
            // already seen.
            context.Push("x", WorkItemStatus.ePending, "{}");
            context.Dispose();
            return new WeakReference(context);
        }

        [Fact]
        public void ADisposedContextIsNoLongerHeldByTheHost()
        {
            WeakReference context = UsedAndDisposed();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // If the host still held the context after Dispose, it would survive the full
            // collection.
            Assert.False(context.IsAlive);
        }

        [Fact]
        public void DisposingALoggerWritesTheMessagesStillQueued()
        {
            string root = Path.Combine(Path.GetTempPath(), "das-" + Guid.NewGuid().ToString("N")), file = Path.Combine(root, "das.log");
            roots.Add(root);
            Directory.CreateDirectory(root);
            // The provider's and the launcher's logger; the engine's exit disposes the launcher's.
            Type type = typeof(DasClientContext).Assembly.GetType("DasClientLibrary.Logger");
            using (var logger = (IDisposable)Activator.CreateInstance(type, file, true))
            {
                type.GetProperty("Verb").SetValue(logger, true);
                for (int i = 0; i < 1000; i++)
                    type.GetMethod("Log").Invoke(logger, new object[] { "line " + i });
            }
            // All thousand queued lines must be on disk, in order, each with the "DasService: "
            // prefix, once the using block has disposed the logger.
            Assert.Equal(Enumerable.Range(0, 1000).Select(i => "DasService: line " + i), File.ReadAllLines(file));
        }

        /// <summary>
        /// Overrides only Timeout and Arguments, so the payload shows the defaults of the other
        /// members.
        /// </summary>
        class Limited : DasLocalWorkItem
        {
            public override int Timeout() => 90;
            /// <summary>
            /// HostDwg has an empty verb and Params a localName value type; the expected JSON shows
            /// an empty verb left out and a value put under its value type's key.
            /// </summary>
            public override List<ActivityArgument> Arguments() => new List<ActivityArgument>
            {
                new ActivityArgument("HostDwg", "url", "", "a.dwg"),
                new ActivityArgument("Params", "localName", "put", "params.json"),
            };
        }

        [Fact]
        public void PayloadCarriesTheTimeLimitAndEachArgumentUnderItsValueType()
        {
            var item = new Limited { ConversationId = "x", Priority = WorkItemPriority.eHigh };
            // Parsing and writing the payload again gives compact JSON that can be compared as
            // text.
            JsonNode payload = JsonNode.Parse(item.Payload);
            // eHigh appears as 2, the timeout as LimitProcessingTimeSec, and activityId is empty
            // because ActivityId is not overridden.
            Assert.Equal("{\"action\":\"PostWorkItem\",\"conversationId\":\"x\",\"priority\":2,\"data\":{\"activityId\":\"\",\"LimitProcessingTimeSec\":90,"
                + "\"arguments\":{\"HostDwg\":{\"url\":\"a.dwg\"},\"Params\":{\"localName\":\"params.json\",\"verb\":\"put\"}}}}", payload.ToJsonString());
            // Built once: a later change is not in it.
            item.ConversationId = "y";
            Assert.Contains("\"x\"", item.Payload);
        }
    }
}
