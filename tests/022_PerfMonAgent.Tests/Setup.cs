using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PerfMonAgent.Tests
{
    /// <summary>
    /// The places where part 022 looks for its tools, a traced program, and the intake stand-in on a free
    /// port with the settings pointing at it.
    /// </summary>
    static class Setup
    {
        public static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        public static readonly string Work = Path.Combine(Path.GetTempPath(), "022_PerfMonAgent.Tests");
        public static readonly string Data = Path.Combine(Work, "data");
        public static readonly string Sessions = Path.Combine(Path.GetTempPath(), "xperf-sessions");
        public static int Port;
        static Process intake;

        /// <summary>
        /// The code looks for xperf in "Program Files (x86)\Windows Kits\10\Windows Performance Toolkit", which
        /// Mono (no Program Files folder) checks relative to the current folder and starts from /Windows Kits.
        /// </summary>
        public static void Init()
        {
            if (intake != null)
            {
                return;
            }
            foreach (var folder in new[] { Work, Sessions })
            {
                if (Directory.Exists(folder))
                {
                    Directory.Delete(folder, true);
                }
            }
            Directory.CreateDirectory(Path.Combine(Work, "cad"));
            Directory.CreateDirectory("/Windows Kits/10");
            Shell("chmod +x AcPerfMonAgent.exe xperf.exe wevtutil.exe acad-etw.bat"
                + " && ln -sfn \"" + Dir + "\" \"/Windows Kits/10/Windows Performance Toolkit\""
                + " && ln -sfn \"" + Dir + "\" \"" + Work + "/\\Windows Kits\\10\\Windows Performance Toolkit\""
                + " && cp /bin/sleep acad-etw.bat acad-etw.man \"" + Work + "/cad\" && mv \"" + Work + "/cad/sleep\" \"" + Work + "/cad/acad\""
                + " && cp -r IntakeData \"" + Data + "\"");
            Environment.SetEnvironmentVariable("PATH", Dir + ":" + Environment.GetEnvironmentVariable("PATH"));
            Directory.SetCurrentDirectory(Work);
            // The port of the program's configuration (App.config), which the programs that Run starts read.
            Port = 8095;
            intake = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Dir, "PerfMonIntake.exe") + "\" -port " + Port + " -data \"" + Data + "\"")
                { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            intake.StandardOutput.ReadLine();
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { intake.StandardInput.Close(); intake.WaitForExit(5000); };
            // As the program's configuration sets it.
            ServicePointManager.DefaultConnectionLimit = 100;
            Properties.Settings.Default["IntakeHost"] = "http://127.0.0.1:" + Port;
            Properties.Settings.Default["CERHost"] = "http://127.0.0.1:" + Port;
        }

        public static void Shell(string command)
        {
            using (var process = Process.Start(new ProcessStartInfo("sh", "-c '" + command.Replace("'", "'\\''") + "'") { UseShellExecute = false, WorkingDirectory = Dir }))
            {
                process.WaitForExit();
                Assert.Equal(0, process.ExitCode);
            }
        }

        /// <summary>The program that is traced: a copy of sleep named like the CAD program, beside its registration script.</summary>
        public static Process StartTraced()
        {
            return Process.Start(new ProcessStartInfo(Path.Combine(Work, "cad", "acad"), "300") { UseShellExecute = false });
        }

        /// <summary>The temp folder of the programs that Run starts.</summary>
        public static readonly string Temp = Path.Combine(Work, "tmp");

        /// <summary>Runs the program in a process of its own, in the work folder (temp folder: Temp unless given), and returns its exit code.</summary>
        public static int Run(string args, string temp = null)
        {
            Directory.CreateDirectory(Temp);
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(Dir, "AcPerfMonAgent.exe") + "\" " + args) { UseShellExecute = false, WorkingDirectory = Work };
            start.EnvironmentVariables["TMPDIR"] = temp ?? Temp;
            using (var process = Process.Start(start))
            {
                Assert.True(process.WaitForExit(60000));
                return process.ExitCode;
            }
        }

        /// <summary>
        /// Runs a command on a thread with a message loop, as the program does, and answers its windows:
        /// each message box is read and closed, and each browser window is handed to the given answer.
        /// Returns the command's result; the texts of the message boxes go into messages.
        /// </summary>
        public static int RunWithWindows(Func<int> command, Action<BrowserForm> answer, List<string> messages)
        {
            int result = -1;
            Exception error = null;
            var thread = new Thread(() =>
            {
                var handled = new HashSet<Form>();
                EventHandler scan = (s, e) =>
                {
                    foreach (Form form in new List<Form>(Application.OpenForms.Cast()))
                    {
                        if (form is PleaseWait || !form.Visible || !handled.Add(form))
                        {
                            continue;
                        }
                        if (form is BrowserForm browser)
                        {
                            answer(browser);
                            continue;
                        }
                        var text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        messages.Add(text == null ? form.Text : (string)text.GetValue(form));
                        form.Close();
                    }
                };
                // Mono raises Idle for every thread's handlers, and only when messages come: a timer brings them.
                var timer = new System.Windows.Forms.Timer { Interval = 200 };
                timer.Tick += scan;
                timer.Start();
                Application.Idle += scan;
                try
                {
                    result = command();
                }
                catch (Exception e)
                {
                    error = e;
                }
                Application.Idle -= scan;
                timer.Dispose();
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Assert.True(thread.Join(120000));
            if (error != null)
            {
                throw error;
            }
            return result;
        }

        static IEnumerable<Form> Cast(this FormCollection forms)
        {
            foreach (Form form in forms)
            {
                yield return form;
            }
        }

        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(string name);
        [DllImport("libX11.so.6")] static extern IntPtr XDefaultRootWindow(IntPtr display);
        [DllImport("libX11.so.6")] static extern bool XQueryPointer(IntPtr display, IntPtr window, out IntPtr root, out IntPtr child,
            out int rootX, out int rootY, out int x, out int y, out uint mask);
        [DllImport("libX11.so.6")] static extern int XKeysymToKeycode(IntPtr display, IntPtr keysym);
        [DllImport("libX11.so.6")] static extern int XSendEvent(IntPtr display, IntPtr window, bool propagate, IntPtr mask, ref XKeyEvent key);
        [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);

        [StructLayout(LayoutKind.Sequential)]
        struct XKeyEvent
        {
            public int type; public IntPtr serial; public bool send_event;
            public IntPtr display, window, root, subwindow, time;
            public int x, y, x_root, y_root; public uint state, keycode; public bool same_screen;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 24)] public IntPtr[] rest;
        }

        /// <summary>
        /// Enter for the window under the pointer, as a user presses it in a message box of another process
        /// (Xvfb starts the pointer at the screen's centre, where a message box opens).
        /// </summary>
        public static void PressEnter()
        {
            IntPtr display = XOpenDisplay(null);
            XQueryPointer(display, XDefaultRootWindow(display), out _, out IntPtr window, out _, out _, out _, out _, out _);
            if (window == IntPtr.Zero)
            {
                XCloseDisplay(display);
                return;
            }
            var key = new XKeyEvent { type = 2, display = display, window = window, same_screen = true, rest = new IntPtr[24],
                keycode = (uint)XKeysymToKeycode(display, (IntPtr)0xff0d) };
            XSendEvent(display, window, true, (IntPtr)1, ref key);
            key.type = 3;
            XSendEvent(display, window, true, (IntPtr)2, ref key);
            XCloseDisplay(display);
        }

        public static void WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 300 && !condition(); i++)
            {
                Thread.Sleep(100);
            }
            Assert.True(condition());
        }
    }
}
