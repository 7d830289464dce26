/*
 * Starts VrsServer.exe under mono as a child process, gives it a request queue published over an
 * IPC remoting channel, and runs it on a private Xvfb display. Worker creates a temporary folder,
 * names the channel after it and puts the test process id, the options, the log folder and the
 * queue URL on the command line. The worker pulls sheets through ReceiveRequest and returns
 * answers through SendResponse into Responses, which tests read with Response. Disposing a Worker
 * stops the process first, then withdraws the queue and channel, then deletes the folder.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading;
using Galtarix.Eclipse.Toolkit;

namespace VrsServer.Tests
{
    /// <summary>The client's queue, offered to the worker over IpcChannel as the README example does.</summary>
    public class Queue : MarshalByRefObject, IVrsQueueRemote
    {
        /// <summary>
        /// Filled by Add and drained by ReceiveRequest, so the worker's remote call blocks until a
        /// test queues a sheet.
        /// </summary>
        readonly BlockingCollection<VrsRequest> requests = new BlockingCollection<VrsRequest>();
        /// <summary>
        /// Once cancelled, every pending and later Take fails; the source is never reset.
        /// </summary>
        readonly CancellationTokenSource closed = new CancellationTokenSource();
        public readonly BlockingCollection<VrsResponse> Responses = new BlockingCollection<VrsResponse>();

        public void Add(VrsRequest request) => requests.Add(request);

        /// <summary>From now on the worker's calls fail, as they do when the client is gone.</summary>
        public void Close() => closed.Cancel();

        /// <summary>
        /// serverPid is not used here; a cancelled Take becomes RemotingException, the same kind of
        /// failure a broken channel gives the worker.
        /// </summary>
        public VrsRequest ReceiveRequest(int serverPid)
        {
            try { return requests.Take(closed.Token); }
            catch (OperationCanceledException) { throw new RemotingException("The queue is closed."); }
        }

        public void SendResponse(VrsResponse response, int serverPid) => Responses.Add(response);

        /// <summary>
        /// A null lifetime service gives the marshalled queue an unlimited lease, so remoting does
        /// not drop it while a test waits.
        /// </summary>
        public override object InitializeLifetimeService() => null;
    }

    /// <summary>A display of the tests' own, so that the Enter key that closes the worker's message boxes reaches no other window.</summary>
    public sealed class Display : IDisposable
    {
        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(string name);
        [DllImport("libX11.so.6")] static extern IntPtr XDefaultRootWindow(IntPtr display);
        [DllImport("libX11.so.6")] static extern bool XQueryPointer(IntPtr display, IntPtr window, out IntPtr root, out IntPtr child,
            out int rootX, out int rootY, out int x, out int y, out uint mask);
        [DllImport("libX11.so.6")] static extern int XKeysymToKeycode(IntPtr display, IntPtr keysym);
        [DllImport("libX11.so.6")] static extern int XSendEvent(IntPtr display, IntPtr window, bool propagate, IntPtr mask, ref XKeyEvent e);
        [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);

        [StructLayout(LayoutKind.Sequential)]
        struct XKeyEvent
        {
            public int type; public IntPtr serial; public bool send_event;
            public IntPtr display, window, root, subwindow, time;
            public int x, y, x_root, y_root; public uint state, keycode; public bool same_screen;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 24)] public IntPtr[] rest;   // the size of an XEvent
        }

        /// <summary>
        /// With -displayfd 1, Xvfb picks a free display and writes its number on the redirected
        /// standard output; the process starts when the field is initialised, before the
        /// constructor body runs.
        /// </summary>
        readonly Process xvfb = Process.Start(new ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp")
            { UseShellExecute = false, RedirectStandardOutput = true });

        /// <summary>
        /// Blocks until Xvfb has reported its display, so a number "5" gives the name ":5".
        /// </summary>
        public Display() { Name = ":" + xvfb.StandardOutput.ReadLine(); }

        public string Name { get; }

        /// <summary>Enter, sent to the window under the pointer (a message box is centred where the pointer starts).</summary>
        public void PressEnter()
        {
            // Each press opens its own connection and closes it at the end.
            IntPtr display = XOpenDisplay(Name);
            // Only the child window under the pointer on the root window is kept; the other
            // outputs are discarded.
            XQueryPointer(display, XDefaultRootWindow(display), out _, out IntPtr window, out _, out _, out _, out _, out _);
            // The keycode is looked up from the keysym for Enter on this display; rest is
            // allocated so the array marshals at its fixed size.
            var key = new XKeyEvent { type = 2, display = display, window = window, same_screen = true, rest = new IntPtr[24],
                keycode = (uint)XKeysymToKeycode(display, (IntPtr)0xff0d) };
            XSendEvent(display, window, true, (IntPtr)1, ref key);     // KeyPress, KeyPressMask
            key.type = 3;
            XSendEvent(display, window, true, (IntPtr)2, ref key);     // KeyRelease, KeyReleaseMask
            XCloseDisplay(display);
        }

        /// <summary>
        /// Waiting after Kill ensures Xvfb has ended before the fixture is considered gone.
        /// </summary>
        public void Dispose() { xvfb.Kill(); xvfb.WaitForExit(); }
    }

    /// <summary>VrsServer.exe started by a client that owns the queue, in a folder of its own (its log and the engine's).</summary>
    public sealed class Worker : IDisposable
    {
        readonly Display display;
        readonly IpcServerChannel channel;
        public readonly Queue Queue = new Queue();
        /// <summary>
        /// A GUID keeps each worker's folder apart, and the folder name also forms the IPC port
        /// name.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "vrs060-" + Guid.NewGuid().ToString("N"));
        public readonly Process Process;

        public Worker(Display display, string options, bool withUrl = true)
        {
            this.display = display;
            Directory.CreateDirectory(Dir);
            string port = "queue-" + Path.GetFileName(Dir);
            channel = new IpcServerChannel(port, port);
            ChannelServices.RegisterChannel(channel, false);
            RemotingServices.Marshal(Queue, port);
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VrsServer.exe");
            var start = new ProcessStartInfo("mono", $"\"{exe}\" {Process.GetCurrentProcess().Id} {options} /log{Dir}"
                + (withUrl ? $" ipc://{port}/{port}" : "")) { UseShellExecute = false, WorkingDirectory = Dir };
            // The worker's windows, including its message boxes, open on the test display.
            start.EnvironmentVariables["DISPLAY"] = display.Name;
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            Process = Process.Start(start);
        }

        /// <summary>
        /// Writes a 340×220 PNG at 200 dpi into Dir: paper background with a 120×40 ink block at
        /// (20,20); returns the full path.
        /// </summary>
        public string Image(string name, Color paper, Color ink)
        {
            string path = Path.Combine(Dir, name);
            using (var bitmap = new Bitmap(340, 220, PixelFormat.Format24bppRgb))
            {
                bitmap.SetResolution(200, 200);
                using (var g = Graphics.FromImage(bitmap))
                {
                    g.Clear(paper);
                    g.FillRectangle(new SolidBrush(ink), 20, 20, 120, 40);
                }
                bitmap.Save(path, ImageFormat.Png);
            }
            return path;
        }

        /// <summary>
        /// Waits up to 60 s for the next answer; null on timeout.
        /// </summary>
        public VrsResponse Response() => Queue.Responses.TryTake(out var response, 60000) ? response : null;

        /// <summary>Presses Enter on the worker's message boxes until it ends; its exit code.</summary>
        public int EndAfterMessages()
        {
            // Up to 60 rounds of 500 ms, about 30 s, pressing Enter on each round the process is
            // still running.
            for (int i = 0; i < 60 && !Process.WaitForExit(500); i++)
                display.PressEnter();
            return Process.ExitCode;
        }

        /// <summary>
        /// Single throws unless exactly one VrsServer*.log exists in the folder.
        /// </summary>
        public string Log => File.ReadAllText(Directory.GetFiles(Dir, "VrsServer*.log").Single());

        public string EngineLog => File.ReadAllText(Path.Combine(Dir, "VrsCmd.log"));

        /// <summary>
        /// The process is stopped before the folder is deleted because it writes its logs there;
        /// unregistering frees the port name.
        /// </summary>
        public void Dispose()
        {
            if (!Process.HasExited)
                Process.Kill();
            Process.WaitForExit();
            RemotingServices.Disconnect(Queue);
            ChannelServices.UnregisterChannel(channel);
            Directory.Delete(Dir, true);
        }
    }
}
