/*
 * Acts as the child process the tests start, with three modes chosen by its arguments. By default
 * it submits three drawings through a polling context, cancels one once it is pending, and waits
 * for the other two. "restart" kills the engine under a running item, and "native" calls the
 * library's host entry points with the raw structures and UTF-8 strings a native host would pass.
 * Events set from the callbacks let the main thread wait, and each mode ends by printing "done" or
 * "timed out" with a matching exit code.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace DasClientLibrary.Tests
{
    /// <summary>The library's caller: submits work items, cancels one, and prints each callback with its data.</summary>
    static class Caller
    {
        /// <summary>
        /// Drives the context by calling its Polling method from a timer, at once and then every
        /// 200 ms, until stopPolling disposes the timer.
        /// </summary>
        class Poll : IPollingStrategy
        {
            Timer timer;
            public void startPolling(IDasClientContext context) => timer = new Timer(_ => context.Polling(context), null, 0, 200);
            public void stopPolling(IDasClientContext context) => timer?.Dispose();
        }

        /// <summary>
        /// A PlotToPdf work item that prints every callback with its conversation id, so the tests
        /// can find each one by line prefix.
        /// </summary>
        class Drawing : DasLocalWorkItem
        {
            readonly string input, output;
            /// <summary>
            /// Pending is set on the first OnPending and Done on OnComplete; the main thread blocks
            /// on these rather than on the console output.
            /// </summary>
            public readonly ManualResetEventSlim Done = new ManualResetEventSlim(), Pending = new ManualResetEventSlim();
            public Drawing(string name, string input, string output) { ConversationId = name; this.input = input; this.output = output; }
            public override string ActivityId() => "PlotToPdf";
            public override List<ActivityArgument> Arguments() => new List<ActivityArgument>
            {
                new ActivityArgument("HostDwg", "url", "get", input),
                new ActivityArgument("Result", "url", "put", output + ".pdf"),
                new ActivityArgument("Report", "url", "put", output + ".json"),
            };
            void Say(string what, string res) => Console.WriteLine($"{ConversationId} {what} {res}");
            /// <summary>
            /// Prints the job id as the word after "OnPending", where the test's regex reads it.
            /// </summary>
            public override void OnPending(string res) { Say("OnPending " + JobId, res); Pending.Set(); }
            public override void OnSuccess(string res) => Say("OnSuccess", res);
            public override void OnFailure(string res) => Say("OnFailure", res);
            public override void OnOutputFileReady(string res) => Say("OnOutputFileReady", res);
            public override void OnOutputJsonReady(string res) => Say("OnOutputJsonReady", res);
            public override void OnComplete() { Say("OnComplete", ""); Done.Set(); }
        }

        /// <summary>Caller DIR [native]: the drawings DIR/a.dwg and DIR/c.dwg (b.dwg is missing); outputs beside them.</summary>
        static int Main(string[] args)
        {
            string dir = args[0];
            // "native" selects Native; any other second argument selects Restart.
            if (args.Length > 1)
                return args[1] == "native" ? Native(dir) : Restart(dir);
            DasClientHost.Instance.RegisterNotifier((id, status, res) => Console.WriteLine($"{id} notified {status}"));
            var context = new DasClientContext { PollingStategy = new Poll() };
            var a = new Drawing("a", Path.Combine(dir, "a.dwg"), Path.Combine(dir, "a"));
            var b = new Drawing("b", Path.Combine(dir, "b.dwg"), Path.Combine(dir, "b"));
            var c = new Drawing("c", Path.Combine(dir, "c.dwg"), Path.Combine(dir, "c"));
            foreach (var item in new[] { a, b, c })
                context.SubmitWorkItem(item);
            // Cancelling only after c is pending makes the cancel reach an item the engine is
            // already running; the wait's result is not checked.
            c.Pending.Wait(TimeSpan.FromSeconds(60));
            // The context drops c, so only the host's notifier prints its cancellation.
            context.CancelWorkItem(c);
            // The non-short-circuit & makes b's wait run even if a's timed out.
            bool done = a.Done.Wait(TimeSpan.FromSeconds(60)) & b.Done.Wait(TimeSpan.FromSeconds(60));
            // Leaves half a second for callbacks still arriving, since the test expects "done" as
            // the last output line.
            Thread.Sleep(500);
            Console.WriteLine(done ? "done" : "timed out");
            Console.Out.Flush();
            // Exits the process outright, so the polling timer or other threads cannot keep it
            // running.
            Environment.Exit(done ? 0 : 1);
            return 0;
        }

        /// <summary>Caller DIR restart: the engine ends while a.dwg runs; a goes to a new engine and completes.</summary>
        static int Restart(string dir)
        {
            var context = new DasClientContext { PollingStategy = new Poll() };
            var a = new Drawing("a", Path.Combine(dir, "a.dwg"), Path.Combine(dir, "a"));
            context.SubmitWorkItem(a);
            a.Pending.Wait(TimeSpan.FromSeconds(60));
            // Kills the engine process the launcher started while a is running; a must then be
            // sent to a new engine, which prints a second OnPending.
            DasLocalLauncherLib.DasLocalLauncher.Instance.DasLocalProcess().Kill();
            bool done = a.Done.Wait(TimeSpan.FromSeconds(60));
            Console.WriteLine(done ? "done" : "timed out");
            Console.Out.Flush();
            Environment.Exit(done ? 0 : 1);
            return 0;
        }

        /// <summary>
        /// Returns a zero-terminated UTF-8 copy of s in a block from AllocHGlobal, in the form the
        /// native entry points take.
        /// </summary>
        static IntPtr Utf8(string s)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(s + "\0");
            IntPtr p = Marshal.AllocHGlobal(bytes.Length);
            Marshal.Copy(bytes, 0, p, bytes.Length);
            return p;
        }

        /// <summary>
        /// Reads bytes up to the first zero and decodes them as UTF-8; a pointer to a zero byte
        /// gives an empty string.
        /// </summary>
        static string FromUtf8(IntPtr p)
        {
            var bytes = new List<byte>();
            for (int i = 0; Marshal.ReadByte(p, i) != 0; i++)
                bytes.Add(Marshal.ReadByte(p, i));
            return Encoding.UTF8.GetString(bytes.ToArray());
        }

        /// <summary>
        /// Held in a static field so the delegate stays reachable while the library holds the
        /// function pointer made from it.
        /// </summary>
        static NativeHost.NativeWorkItemCallbackDelegate s_Callback;

        /// <summary>A native host reaches the entry points by name, as Mono's embedding API does (C# refuses a direct call).</summary>
        static void Call(string entryPoint, IntPtr arg) => typeof(NativeHost).GetMethod(entryPoint).Invoke(null, new object[] { arg });

        /// <summary>What the native side does: its callback, two work items with their own payloads, one cancelled by its id.</summary>
        static int Native(string dir)
        {
            var pending = new ManualResetEventSlim();
            var finished = new CountdownEvent(2);
            // Prints each callback with its status as a number. n2's pending status releases the
            // cancel below, and a success or a cancellation counts one of the two items as
            // finished.
            s_Callback = (id, status, res) =>
            {
                string conversationId = FromUtf8(id);
                Console.WriteLine($"{conversationId} native {status} {FromUtf8(res)}");
                if (conversationId == "n2" && status == (int)WorkItemStatus.ePending)
                    pending.Set();
                if (status == (int)WorkItemStatus.eSuccess || status == (int)WorkItemStatus.eCancelled)
                    finished.Signal();
            };
            // The callback is registered before any item is submitted, so no status is missed.
            Call("RegisterWorkItemCallback", Marshal.GetFunctionPointerForDelegate(s_Callback));
            foreach (var (id, drawing) in new[] { ("n1", "a"), ("n2", "c") })
            {
                // The payload is the JSON a native host would send; n2's PDF would go to n2.pdf,
                // which the test expects never to appear.
                string payload = "{\"action\":\"PostWorkItem\",\"conversationId\":\"" + id + "\",\"data\":{\"activityId\":\"PlotToPdf\",\"arguments\":{"
                    + "\"HostDwg\":{\"url\":\"" + Path.Combine(dir, drawing + ".dwg") + "\"},\"Result\":{\"url\":\"" + Path.Combine(dir, id + ".pdf") + "\",\"verb\":\"put\"}}}}";
                var args = new NativeHost.WorkItemArgs { ConversationId = Utf8(id), Payload = Utf8(payload), Priority = (int)WorkItemPriority.eHigh, Type = 1 };
                // The structure is copied into unmanaged memory and passed by pointer, as a native
                // caller would pass it.
                IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(args));
                Marshal.StructureToPtr(args, p, false);
                Call("SubmitWorkItem", p);
            }
            pending.Wait(TimeSpan.FromSeconds(60));
            // Cancels by the UTF-8 conversation id alone, without a work item object.
            Call("CancelWorkItem", Utf8("n2"));
            bool done = finished.Wait(TimeSpan.FromSeconds(60));
            Console.WriteLine(done ? "done" : "timed out");
            Console.Out.Flush();
            Environment.Exit(done ? 0 : 1);
            return 0;
        }
    }
}
