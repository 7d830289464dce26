using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.Licensing.Tests
{
    static class Setup
    {
        public static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        public static readonly string ProxyExe = Path.Combine(Dir, "Galtarix.Licensing.TotalAgility.Proxy.exe");
        public static readonly string ToaConfig = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "TotalAgility", "toaconfig.xml");
        public const int RemotingPort = 2424;

        public static int FreePort()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>
        /// Whether a socket listens on the port, read from the kernel's table (a test connection
        /// would leave the port waiting, and the next listener could not take it).
        /// </summary>
        public static bool Listens(int port)
        {
            string local = ":" + port.ToString("X4") + " ";
            return new[] { "/proc/net/tcp", "/proc/net/tcp6" }.Where(File.Exists).SelectMany(File.ReadLines)
                .Select(line => line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                .Any(fields => fields.Length > 3 && (fields[1] + " ").EndsWith(local) && fields[3] == "0A");
        }

        public static void WriteToaConfig(string elements)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(ToaConfig));
            File.WriteAllText(ToaConfig, "<TotalAgiltyLicProxy>" + elements + "</TotalAgiltyLicProxy>");
        }

        /// <summary>ACConfig of a test installation names the proxy as this machine's licence server.</summary>
        public static void PointClientAt(int port)
        {
            string server = Path.Combine(Path.GetTempPath(), "043_GaltarixLicensing.Tests", "Server");
            Directory.CreateDirectory(server);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
            {
                key.SetValue("ServerPath", server);
                key.Flush();
            }
            IACConfig config = new ACConfig();
            config.Initialize(server, null);
            config.Write("<ACConfig><Services><Licensing><Service Host=\"localhost\" WcfPort=\"" + port + "\" /></Licensing></Services></ACConfig>");
        }

        /// <summary>Runs the program in a process of its own; returns its exit code and all it wrote.</summary>
        public static int Run(string args, out string output)
        {
            using (Process process = Process.Start(new ProcessStartInfo("mono", "\"" + ProxyExe + "\" " + args)
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                Task<string> error = process.StandardError.ReadToEndAsync();
                output = process.StandardOutput.ReadToEnd();
                Assert.True(process.WaitForExit(30000));
                output += error.Result;
                return process.ExitCode;
            }
        }
    }

    /// <summary>The hosting platform's licence service (its stand-in) on a free port.</summary>
    sealed class StandIn : IDisposable
    {
        public readonly int Port = Setup.FreePort();
        readonly Process process;
        readonly StringBuilder output = new StringBuilder();

        public StandIn()
        {
            process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Setup.Dir, "LicenseServerService.exe") + "\" -port " + Port)
                { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            process.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
            process.BeginOutputReadLine();
            for (int i = 0; i < 300 && !Setup.Listens(Port); i++)
                Thread.Sleep(100);
        }

        public string Address => "http://127.0.0.1:" + Port + "/LicenseServerService";

        string Output
        {
            get { lock (output) return output.ToString(); }
        }

        /// <summary>
        /// Asserts that the stand-in wrote the text. Its lines come in on another thread, maybe after
        /// the answer that the caller already holds: wait for them (bounded).
        /// </summary>
        public void AssertWrote(string text)
        {
            for (int i = 0; i < 100 && !Output.Contains(text); i++)
                Thread.Sleep(100);
            Assert.Contains(text, Output);
        }

        public void Dispose()
        {
            process.StandardInput.Close();
            if (!process.WaitForExit(10000))
                process.Kill();
            process.Dispose();
        }
    }

    /// <summary>
    /// The program started with -runlocally in an application domain of its own, whose .config is
    /// the shipped one with the licence service on a free port and the given client alive time.
    /// Its -stopservice runs in the same process, where the stop event is seen.
    /// </summary>
    sealed class RunningProxy : IDisposable
    {
        public readonly int Port = Setup.FreePort();
        readonly AppDomain domain;
        readonly Task<int> run;

        public RunningProxy(StandIn platform, int aliveSec = 1200)
        {
            Setup.WriteToaConfig("<hostname>proxy-one</hostname><licServiceURI>" + platform.Address + "</licServiceURI><cacheSync>1000</cacheSync>");
            string config = Path.Combine(Path.GetTempPath(), "043-proxy-" + Port + ".config");
            File.WriteAllText(config, File.ReadAllText(Setup.ProxyExe + ".config")
                .Replace("localhost:3581", "localhost:" + Port).Replace("\"60\"", "\"1\"").Replace("\"1200\"", "\"" + aliveSec + "\""));
            domain = AppDomain.CreateDomain("proxy", null, new AppDomainSetup { ApplicationBase = Setup.Dir, ConfigurationFile = config });
            run = Task.Factory.StartNew(() => domain.ExecuteAssembly(Setup.ProxyExe, new[] { "-runlocally" }), TaskCreationOptions.LongRunning);
            // The start opens the WCF service first and the Remoting channel after it: wait for both.
            for (int i = 0; i < 300 && !run.IsCompleted && !(Setup.Listens(Port) && Setup.Listens(Setup.RemotingPort)); i++)
                Thread.Sleep(100);
            Assert.False(run.IsCompleted, "The proxy did not start.");
        }

        /// <summary>Runs -stopservice; returns the exit code of -runlocally.</summary>
        public int Stop()
        {
            Assert.Equal(0, domain.ExecuteAssembly(Setup.ProxyExe, new[] { "-stopservice" }));
            Assert.True(run.Wait(30000));
            return run.Result;
        }

        /// <summary>Stops the program if it still runs (its domain stays loaded: Mono can't unload it).</summary>
        public void Dispose()
        {
            if (!run.IsCompleted)
                Stop();
        }
    }
}
