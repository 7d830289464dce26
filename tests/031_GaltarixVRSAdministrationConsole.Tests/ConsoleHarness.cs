using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console;
using Microsoft.Win32;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace AdministrationConsole.Tests
{
    /// <summary>
    /// Runs the console the way its start does, on a UI thread of the test, and plays a script on
    /// its main window once that is shown. Message boxes are closed as they come and their texts
    /// kept. The per-user settings (XDG_CONFIG_HOME) point at an emptied temporary folder.
    /// </summary>
    static class ConsoleHarness
    {
        public static readonly string AppData = Path.Combine(Path.GetTempPath(), "031_Console.Tests");
        public static readonly string ConsoleExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VRSAdministrationConsole.exe");

        static ConsoleHarness()
        {
            if (Directory.Exists(AppData)) Directory.Delete(AppData, true);
            Directory.CreateDirectory(AppData);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", AppData);
        }

        public static string AdminConfigFile
        {
            get { return Path.Combine(AppData, "Galtarix", "VRS", "AdminConfig", "AdminConfig.xml"); }
        }

        /// <summary>Runs start(), playing script on the main window; the exit code and the message boxes' texts.</summary>
        public static int Run(Func<int> start, Action<AdminDialog> script, List<string> messages)
        {
            int result = -1;
            Exception failure = null;
            Thread ui = new Thread(() =>
            {
                using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 })
                using (new System.Threading.Timer(_ => CloseMessageBoxes(messages), null, 200, 200))
                {
                    bool played = false;
                    timer.Tick += (s, e) =>
                    {
                        // Mono keeps a window closed while it loads in its open forms: the newest is this run's.
                        AdminDialog dialog = Application.OpenForms.OfType<AdminDialog>().LastOrDefault();
                        if (played || dialog == null || !dialog.Visible) return;
                        played = true;
                        try { script(dialog); }
                        catch (Exception ex) { failure = ex; }
                        if (failure != null && !dialog.IsDisposed) dialog.Close();
                    };
                    timer.Start();
                    result = start();
                }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            if (!ui.Join(TimeSpan.FromSeconds(90))) throw new TimeoutException("The console did not end.");
            if (failure != null) throw new Exception("Script failed", failure);
            return result;
        }

        static readonly HashSet<Form> closed = new HashSet<Form>();

        /// <summary>Closes the open message boxes (from a timer thread, through their own), keeping their texts.</summary>
        static void CloseMessageBoxes(List<string> messages)
        {
            Form[] forms;
            try { forms = Application.OpenForms.Cast<Form>().ToArray(); }
            catch (InvalidOperationException) { return; }
            foreach (Form form in forms.Where(f => f.GetType().Name == "MessageBoxForm" && f.IsHandleCreated))
            {
                form.BeginInvoke((Action)(() =>
                {
                    // A nested run's timer sees the same box: each box is read and closed once.
                    lock (closed) if (form.IsDisposed || !closed.Add(form)) return;
                    string text = form.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic)
                        .Where(f => f.FieldType == typeof(string)).Select(f => (string)f.GetValue(form))
                        .FirstOrDefault(v => !string.IsNullOrEmpty(v) && v != form.Text);
                    lock (messages) messages.Add(text ?? form.Text);
                    form.Close();
                }));
            }
        }

        /// <summary>A private member of the main window, by its name.</summary>
        public static T Get<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(owner);
        }

        /// <summary>Runs the console's program in its own process; its exit code.</summary>
        public static int RunProcess(params string[] args)
        {
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + ConsoleExe + "\" " + string.Join(" ", args.Select(a => "\"" + a + "\"")))
            {
                UseShellExecute = false,
            };
            psi.EnvironmentVariables["XDG_CONFIG_HOME"] = AppData;
            using (Process p = Process.Start(psi))
            {
                if (!p.WaitForExit(60000))
                {
                    p.Kill();
                    throw new TimeoutException("The console did not end.");
                }
                return p.ExitCode;
            }
        }

        public static string LogText
        {
            get
            {
                string log = Directory.GetFiles(AppData, "*.log", SearchOption.AllDirectories).FirstOrDefault();
                return log == null ? string.Empty : File.ReadAllText(log);
            }
        }

        /// <summary>Sets a value of HKEY_LOCAL_MACHINE for the test; the returned action puts the old one back.</summary>
        public static Action SetMachineValue(string keyName, string name, object value)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyName))
            {
                object before = key.GetValue(name);
                if (value == null) key.DeleteValue(name, false); else key.SetValue(name, value);
                return () =>
                {
                    using (RegistryKey k = Registry.LocalMachine.CreateSubKey(keyName))
                    {
                        if (before == null) k.DeleteValue(name, false); else k.SetValue(name, before);
                    }
                };
            }
        }
    }
}
