/*
 * Builds a throwaway installation and runs the licence service as a child Mono process for the
 * tests. Install's static constructor runs on its first use, which ServiceStart forces through the
 * empty Ensure. It wipes the server folder, writes the install paths to the registry and writes an
 * ACConfig with a dead localhost entry ahead of this machine's entry. ServiceStart launches the
 * start program and blocks until its output says it started. Stop sends Enter, then collects the
 * exit code and output. Parallel test runs are turned off, so tests sharing these folders, keys
 * and ports do not run at once.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.RENLETEC.ACLicSrv.Tests
{
    /// <summary>
    /// A test installation (registry below the test's own MONO_REGISTRY_PATH, see test.runsettings):
    /// server folder with ACConfig naming free ports for this machine's licence server, after an
    /// entry for a server that does not answer.
    /// </summary>
    static class Install
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "014_GaltarixRENLETECACLicSrv.Tests");
        public static readonly string Server = Path.Combine(Root, "Server");
        public static readonly string OldServerData = Path.Combine(Server, "DB");
        /// <summary>
        /// Three separate FreePort calls, in field order; each port was free when the system handed
        /// it out and is released before the service binds it.
        /// </summary>
        public static readonly int LegacyPort = FreePort(), WcfPort = FreePort(), DeadPort = FreePort();

        static Install()
        {
            // Clears DB data and ACConfig left by earlier runs before rebuilding them.
            if (Directory.Exists(Server))
                Directory.Delete(Server, true);
            Directory.CreateDirectory(OldServerData);
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
            {
                oKey.SetValue("ServerPath", Server);
                oKey.SetValue("LocalPath", Path.Combine(Root, "Local"));
                // The older install's data lies two folders above the program folder.
                oKey.SetValue("ExePath", Path.Combine(Root, "Bin", "x"));
                oKey.Flush();
            }
            IACConfig oConfig = new ACConfig();
            oConfig.Initialize(Server, null);
            // The first entry names DeadPort, where nothing listens, so a client has to pass over
            // it to this machine's entry with the legacy and WCF ports.
            oConfig.Write("<ACConfig><Services><Licensing>"
                + "<Service Host=\"localhost\" WcfPort=\"" + DeadPort + "\" />"
                + "<Service Host=\"" + Environment.MachineName + "\" Port=\"" + LegacyPort + "\" WcfPort=\"" + WcfPort + "\" />"
                + "</Licensing></Services></ACConfig>");
        }

        /// <summary>
        /// No body: calling it only makes the static constructor above run, once, before the first
        /// service start.
        /// </summary>
        public static void Ensure()
        {
        }

        static int FreePort()
        {
            // Port 0 lets the system pick a free port, read back from the bound endpoint before
            // the listener stops.
            TcpListener oListener = new TcpListener(IPAddress.Loopback, 0);
            oListener.Start();
            int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
            oListener.Stop();
            return nPort;
        }

        public static bool Listens(int nPort)
        {
            try
            {
                // A successful connect means something listens; a refused one throws
                // SocketException and gives false.
                new TcpClient("127.0.0.1", nPort).Close();
                return true;
            }
            catch (SocketException)
            {
                return false;
            }
        }
    }

    /// <summary>The licence service run through its start (ACLicSrvStart.exe) under Mono.</summary>
    sealed class ServiceStart : IDisposable
    {
        readonly Process m_oProcess;
        readonly StringBuilder m_oOutput = new StringBuilder(), m_oErrors = new StringBuilder();

        public ServiceStart()
        {
            Install.Ensure();
            string strExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ACLicSrvStart.exe");
            // Standard input is redirected so Stop can send Enter; output is read line by line
            // below and errors are read asynchronously.
            m_oProcess = Process.Start(new ProcessStartInfo("mono", "\"" + strExe + "\"")
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            });
            // Error lines arrive on another thread while Errors may be read from the test's
            // thread, hence the lock.
            m_oProcess.ErrorDataReceived += (s, e) => { lock (m_oErrors) m_oErrors.AppendLine(e.Data); };
            m_oProcess.BeginErrorReadLine();
            // Waits for the line that the start writes once the service runs (or for its end).
            Task<bool> oStarted = Task.Run(() =>
            {
                string strLine;
                while ((strLine = m_oProcess.StandardOutput.ReadLine()) != null)
                {
                    m_oOutput.AppendLine(strLine);
                    // Lines up to "started" stay in m_oOutput so Stop can return the whole output.
                    if (strLine.Contains("started"))
                        return true;
                }
                // False when the output closes first, that is, the process ended without starting.
                return false;
            });
            // Waits up to 60 s; && skips Result on a timeout, and the message shows the output so
            // far.
            Assert.True(oStarted.Wait(60000) && oStarted.Result, "The service did not start: " + m_oOutput);
        }

        /// <summary>Presses Enter; returns the exit code and all that the start wrote.</summary>
        public int Stop(out string strOutput)
        {
            // The empty line is the Enter the start program waits for before stopping.
            m_oProcess.StandardInput.WriteLine();
            // The timed wait fails the test after 30 s; the untimed one that follows also waits
            // for the asynchronous error reading to finish.
            Assert.True(m_oProcess.WaitForExit(30000));
            m_oProcess.WaitForExit();
            // Collects what came after "started", since the reader task returned at that line.
            m_oOutput.Append(m_oProcess.StandardOutput.ReadToEnd());
            strOutput = m_oOutput.ToString();
            return m_oProcess.ExitCode;
        }

        /// <summary>What the start wrote to standard error.</summary>
        public string Errors
        {
            get { lock (m_oErrors) return m_oErrors.ToString(); }
        }

        public void Dispose()
        {
            // Kills a process still running, e.g. when a test fails before Stop.
            if (!m_oProcess.HasExited)
                m_oProcess.Kill();
            m_oProcess.Dispose();
        }
    }
}
