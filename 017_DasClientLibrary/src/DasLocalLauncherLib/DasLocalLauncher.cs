using System.Diagnostics;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Text.Json;
using System.Text.RegularExpressions;
using System.Threading;
using DasClientLibrary;

namespace DasLocalLauncherLib;

/// <summary>
/// Represents the configuration settings required to start a Das.Local process.
/// </summary>
internal class DasLocalProcessInfo
{
    #region Public Properties

    /// <summary>
    /// The running Das.Local process.
    /// </summary>
    public Process DasLocalProcess;

    /// <summary>
    /// The engine folder to be used by the Das.Local process.
    /// </summary>
    public string EngineFolder = "";

    /// <summary>
    /// The localhost port to be used by the Das.Local process.
    /// </summary>
    public int Port = -1;

    /// <summary>
    /// The API key to be used by the Das.Local process.
    /// </summary>
    public string ApiKey = "";

    #endregion

}


/// <summary>
/// Provides functionality to manage websocket ports, including retrieving used ports,
/// finding available ports, and checking port usage.
/// </summary>
internal class WebSocketPort
{
    #region Public Methods

    /// <summary>
    /// Retrieves the set of ports currently in use.
    /// </summary>
    /// <returns>A HashSet of integers representing the ports in use.</returns>
    public static HashSet<int> getPortsUsed()
    {
        // Only listening TCP sockets are collected, so a port used by an outbound connection is
        // not reported. The set is a snapshot, and a port can be taken after it is read.
        var listeners = IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners();
        var portsInUse = new HashSet<int>();
        foreach (var listener in listeners)
        {
            portsInUse.Add(listener.Port);
        }

        return portsInUse;
    }

    /// <summary>
    /// Finds the next available port starting from the specified port number.
    /// </summary>
    /// <param name="startFromPort">The port number to start searching from. Default is 3000.</param>
    /// <returns>The first available port number.</returns>
    public static int getAvailablePort(int startFromPort = 3000)
    {
        // Scans upward from the start port. For example, start 6000 with 6000 and 6001 listening
        // gives 6002. The bound is exclusive, so 65535 is never returned. If nothing is free, the
        // start port itself is returned.
        var portsUsed = getPortsUsed();
        var initialPort = startFromPort;
        for (var portAvailable = initialPort; portAvailable < 65535; portAvailable++)
        {
            if (!portsUsed.Contains(portAvailable))
            {
                return portAvailable;
            }
        }

        Console.WriteLine($"cannot find unsed port");
        return initialPort;
    }

    /// <summary>
    /// Checks whether a specific port is currently in use.
    /// </summary>
    /// <param name="portId">The port number to check.</param>
    /// <returns>True if the port is in use; otherwise, false.</returns>
    public static bool isPortUsed(int portId)
    {
        // Takes a fresh snapshot on every call, so polling this in a loop sees new listeners.
        var portsUsed = getPortsUsed();
        return portsUsed.Contains(portId);
    }
    #endregion
}

/// <summary>
/// Provides a system-wide mutex that serializes the launching of the Das.Local process.
/// </summary>
internal class GlobalMutex : IDisposable
{
    /// <summary>
    /// True once WaitOne has acquired the mutex. ReleaseMutex and Dispose release only when it is
    /// set.
    /// </summary>
    public bool mHasHandle;
    private Mutex? mMutex;

    #region Private: Public Methods

    private void InitMutex()
    {
        // This name is the same in every process, so all launchers on the machine contend for one
        // kernel mutex. The "Global\" prefix puts it in the global namespace, shared across
        // sessions, and the format wraps the id in braces.
        var mutexId = String.Format("Autodesk.AutoCAD.AcDasLocalLauncher");
        var mutexSecurity = String.Format("Global\\{{{0}}}", mutexId);
        // initiallyOwned is false, so creating the mutex does not acquire it. WaitOne must be
        // called before the guarded work.
        mMutex = new Mutex(false, mutexSecurity);
    }

    /// <summary>
    /// A negative value means wait without limit.
    /// </summary>
    private int mTimeout = -1; //infinite

    public GlobalMutex(int timeOut)
    {
        mTimeout = timeOut;
        // Create a new Mutex. The creating thread does not own the mutex.
        InitMutex();
    }

    /// <summary>
    /// Either returns true or throws TimeoutException, so callers never see false.
    /// </summary>
    public bool WaitOne()
    {
        try
        {
            if (mTimeout < 0)
            {
                mHasHandle = mMutex.WaitOne(Timeout.Infinite, false);
            }
            else
            {
                mHasHandle = mMutex.WaitOne(mTimeout, false);
            }

            if (mHasHandle == false)
            {
                throw new TimeoutException("Timeout waiting for exclusive access on SingleInstance");
            }
        }
        catch (AbandonedMutexException)
        {
            // An abandoned mutex is one whose previous owner exited without releasing it. This
            // thread still acquires it, so it counts as held.
            mHasHandle = true;
        }

        return mHasHandle;
    }

    /// <summary>
    /// A Mutex can only be released by the thread that acquired it. Call this on the same thread as
    /// WaitOne.
    /// </summary>
    public void ReleaseMutex()
    {
        if (mMutex != null && mHasHandle)
        {
            mMutex.ReleaseMutex();
        }
    }

    public void Dispose()
    {
        if (mMutex != null)
        {
            if (mHasHandle)
            {
                mMutex.ReleaseMutex();
            }

            mMutex.Close();
        }
    }

    #endregion
}


/// <summary>
/// Provides a launcher for the Das.Local process.
/// </summary>
public class DasLocalLauncher
{
    /// <summary>
    /// Port of the service last reused or started. Url builds on it.
    /// </summary>
    private int mPort;

    #region private variables

    private Logger? mLogger;
    /// <summary>
    /// mMutexLock serializes threads in this process and mGlobalMutex serializes processes. Both
    /// are static, so every caller shares them. The lock is always taken before the global mutex.
    /// </summary>
    private static readonly object mMutexLock = new object();
    /// <summary>
    /// A timeout of -1 makes WaitOne block until the mutex is free.
    /// </summary>
    private static readonly GlobalMutex mGlobalMutex = new GlobalMutex(-1);
    private static string DASLOCAL_CONFIG_FILENAME = "das.local.config.json";
    private Process? mDasLocalProcess;

    #endregion

    #region Public Properties

    /// <summary>
    /// Gets the name of the Das.Local configuration file.
    /// </summary>
    public static string ConfigFile
    {
        get => DASLOCAL_CONFIG_FILENAME;
    }

    #endregion

    /// <summary>
    /// Lazy's default thread-safe mode creates a single launcher even if Instance is first read
    /// from several threads at once.
    /// </summary>
    private static readonly Lazy<DasLocalLauncher> lazy =
        new Lazy<DasLocalLauncher>(() => new DasLocalLauncher());

    /// <summary>
    /// Gets the singleton instance of the Das.Local launcher.
    /// </summary>
    public static DasLocalLauncher Instance
    {
        get { return lazy.Value; }
    }

    private string mApiKey = "";

    // Make the constructor private to prevent direct instantiation
    private DasLocalLauncher()
    {
    }


    /// <summary>
    /// Splits PATH on ';' and returns the first directory entry where the file exists, or null when
    /// none does.
    /// </summary>
    private static string? ExpandPath(string fileName)
    {
        var execPath = Environment.GetEnvironmentVariable("PATH")
            .Split(';')
            .Select(x => Path.Combine(x, fileName))
            .Where(x => File.Exists(x))
            .FirstOrDefault();
        return execPath;
    }


    /// <summary>
    /// The service is started with an http --urls address; this returns the same host and port with
    /// the ws scheme.
    /// </summary>
    public string Url()
    {
        return $"ws://localhost:{mPort}";
    }

    public string ApiKey()
    {
        return mApiKey;
    }

    public Process DasLocalProcess()
    {
        return mDasLocalProcess;
    }

    /// <summary>
    /// Launches the Das.Local external process with the specified engine folder and configuration,
    /// environment variables.
    /// </summary>
    /// <param name="engineFolder">The folder containing the engine files.</param>
    /// <param name="config">The configuration settings for Das.Local. If null, the default settings are used.</param>
    /// <param name="envVars">The environment variables to set for the Das.Local. If null, the default environment variables are used.</param>
    /// <remarks>
    /// /// <para>
    /// The function first tries to extract the Das.Local process info from an already running instance using the specified engine folder and port settings. 
    /// If an appropriate process is already running, it returns these details. Otherwise, it proceeds to start a new process.
    /// </para>
    /// <para>For normal cases, the precefed port id is semi-fixed and the engine root folder changes on each update. The prefered port id will be used
    /// if the process's engine folder is the only diff. If there are two processes using the same port number, the app will terminate and throws an exception at startup.
    /// This happens only if two concurrently updated AutoCAD releases are active when launching the DasService, which is rare and
    /// can be handled by shutting down one of them before launching the Service.
    /// 
    /// Environment virables: 
    /// By default:
    /// {"REALDWG_LOG_ASSERT", "0"}
    /// {"BlockStream_USEWHIPFORPREVIEW", "1"}
    /// Other environment variables and their recommended values:
    /// OD_OPM_PERSIST_PATH          : optimized look-up table for operation management        : %APPDATA%\Autodesk\AutoCAD 2026
    /// REALDWG_LOG_VERBOSE          : 1:  For error logs 完整版日志 ：The full version of the log | Error logs folder: %TEMP%\OdDbIoErrors
    /// OD_LOG_LEVEL                        : ErrorOnly
    /// OD_TRANSIENTMANAGER_AUTOFLUSH : 0 release asap
    /// REALDWG_LOG_ASSERT          : 0: disbale message box
    /// BlockStream_USEWHIPFORPREVIEW        : 1 (use wbbp for preview generation) or 0 (use BitBlt for preview generation)
    /// PREVDISABLETEXTFLATTEN      : 1 (for wbbp preview generation to avoid crash due to font strips is 20,000+ ), 0, default in release
    /// </para>
    /// </remarks>
    /// <returns>
    /// A tuple containing the connection URL, API key, and a reference to the Das.Local process.
    /// </returns>
    public (string, string, Process?) Launch(string engineFolder, DasClientLibrary.DasLocalConfiguration config = null,
        Dictionary<string, string>? envVars = null)
    {
        if (config == null)
        {
            config = new DasClientLibrary.DasLocalConfiguration();
        }

        // The two defaults apply only when envVars is null. A caller-supplied dictionary replaces
        // them entirely.
        if (envVars == null)
        {
            envVars = new();
            envVars["REALDWG_LOG_ASSERT"] = "0";
            envVars["BlockStream_USEWHIPFORPREVIEW"] = "1";
        }

        var preferredPort = config.PreferredPort;
        // Unlocked first check, so reusing a running service needs no lock.
        var dasLocalInfo = extractDasLocalInfo(engineFolder, preferredPort);
        // check if an appropriate process is running
        if (dasLocalInfo != null && dasLocalInfo.Port != -1)
        {
            // found one, return the process's conn & pid.
            mApiKey = dasLocalInfo.ApiKey;
            mPort = dasLocalInfo.Port;
            mDasLocalProcess = dasLocalInfo.DasLocalProcess;
            return (Url(), ApiKey(), DasLocalProcess());
        }
        // start a new process, it will update mPort and return the new port
        lock (mMutexLock)
        {
            // check if the process has been loaded by another process
            mGlobalMutex.WaitOne();
            // The try begins after WaitOne, so the finally releases only a mutex that is held.
            try
            {
                // Checked again under both locks, because another thread or process may have
                // started a matching service while this one waited. Without this, two services
                // would start.
                dasLocalInfo = extractDasLocalInfo(engineFolder, preferredPort);
                if (dasLocalInfo != null && dasLocalInfo.Port != -1)
                {
                    // found one, return the process's conn & pid.
                    mApiKey = dasLocalInfo.ApiKey;
                    mPort = dasLocalInfo.Port;
                    mDasLocalProcess = dasLocalInfo.DasLocalProcess;
                    return (Url(), ApiKey(), DasLocalProcess());
                }

                // For example, preferred 6000 busy and 6001 free gives 6001. A later Launch with
                // the same preference still reuses it, because extractDasLocalInfo accepts nearby
                // ports.
                if (WebSocketPort.isPortUsed(preferredPort))
                {
                    mPort = WebSocketPort.getAvailablePort(preferredPort);
                }
                else
                {
                    mPort = preferredPort;
                }


                // Each new service gets a fresh random key. It is passed on the command line and
                // handed back to the caller.
                mApiKey = $"{System.Guid.NewGuid()}";
                mDasLocalProcess = null;
                // Returns once something listens on mPort. If nothing does within about 20 s, it
                // throws and the catch below takes over.
                if (!createDasLocalProcess(engineFolder, config, envVars))
                {
                    throw new Exception("Das.Local process cannot be started");
                }
                return (Url(), ApiKey(), DasLocalProcess());
            }
            catch (Exception)
            {
                mDasLocalProcess?.Kill();
                throw;
            }
            finally
            {
                mGlobalMutex.ReleaseMutex();
            }
        }

        // Not reached, since every path in the locked block returns or throws. The tuple reflects
        // the fields as they were left.
        return (Url(), ApiKey(), DasLocalProcess());
    }

    /// <summary>
    /// A service matches when its engine folder is equal ignoring case and its port is within
    /// ProcessorCount of the preferred port. For example, with 8 processors and preferred 6000,
    /// ports 5992 through 6008 match. Returns the first match, or null.
    /// </summary>
    private DasLocalProcessInfo? extractDasLocalInfo(string engineFolder, int preferredPort)
    {
        var threshold = System.Environment.ProcessorCount;
        var matchedInstance = getDasLocalInstances().FirstOrDefault(i =>
            Math.Abs(i.Port - preferredPort) <= threshold
            && String.Compare(i.EngineFolder, engineFolder, StringComparison.OrdinalIgnoreCase) == 0);
        return matchedInstance;
    }


    private bool createDasLocalProcess(string engineFolder, DasClientLibrary.DasLocalConfiguration config,
        Dictionary<string, string>? envVars)
    {
        // Define the dotnet core console application
        ProcessStartInfo startInfo = new ProcessStartInfo();
        startInfo.CreateNoWindow = true;
        // UseShellExecute must be false to redirect output and to set Environment.
        startInfo.UseShellExecute = false;
        startInfo.WindowStyle = ProcessWindowStyle.Hidden;
        startInfo.RedirectStandardOutput = true;
        startInfo.RedirectStandardError = true;
        if (envVars != null)
        {
            // Set environment variables
            foreach (var envVar in envVars)
            {
                // Overrides any variable of the same name inherited from this process.
                startInfo.Environment[envVar.Key] = envVar.Value;
            }
        }

        if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
        {
            startInfo.FileName = System.IO.Path.Combine(engineFolder, @"Design Automation\Bin\Das.Local.exe");
            startInfo.Arguments =
                $"Das.Local.dll --ApiKey=\"{mApiKey}\" --PrioritySchedulingFlag=true --AutoWorkItemCancellation=true --IdleTimeout=\"{config.IdleTimeout}\" --JobTimeout=\"{config.JobTimeout}\" --MaxParallelism=\"{Math.Max(config.MaxParallelism, 1)}\" --RateLimits:CpuRate=\"{Math.Max(config.MaxCpuRate, 10)}\" --RateLimits:MaxWorkingSetRate=\"{Math.Max(config.MaxWorkingSetRate, 10)}\" --EngineFolder=\"{engineFolder}\" --urls http://localhost:{mPort}";
        }
        else
        {
            // macOS path
            var appName = RuntimeInformation.ProcessArchitecture == Architecture.X64
                ? "DesignAutomation/Intel64/Das.Local"
                : "DesignAutomation/ARM64/Das.Local";
            // FileName uses the engine folder as given. The bundle subfolder is appended only
            // afterwards, for the --EngineFolder argument.
            startInfo.FileName = System.IO.Path.Combine(engineFolder, appName);
            // we need append "AcCoreConsole.app/Contents/MacOS" to the engine path for macOS
            engineFolder = System.IO.Path.Combine(engineFolder, "AcCoreConsole.app/Contents/MacOS");

            // This variant passes no rate limits and no scheduling or cancellation flags.
            startInfo.Arguments =
                $"--ApiKey=\"{mApiKey}\" --IdleTimeout=\"{config.IdleTimeout}\" --JobTimeout=\"{config.JobTimeout}\" --MaxParallelism=\"{Math.Max(config.MaxParallelism, 1)}\" --EngineFolder=\"{engineFolder}\" --urls http://localhost:{mPort}";
        }


        try
        {
            mDasLocalProcess = Process.Start(startInfo);
            // Capture StandardOutput
            mDasLocalProcess.OutputDataReceived += DasLocalProcess_OutputDataReceived;
            mDasLocalProcess.ErrorDataReceived += DasLocalProcess_OutputDataReceived;
            mDasLocalProcess.Exited += DasLocalProcess_Exited;
            // Reading starts only after the handlers are attached, so no early lines are lost.
            mDasLocalProcess.BeginOutputReadLine();
            mDasLocalProcess.BeginErrorReadLine();
        }
        catch (Exception err)
        {
            Console.WriteLine($"Cannot start process {startInfo.FileName}. exception: {err.Message}" );
            return false;
        }

        // Polls every 10 ms for about 20 s (2001 checks). Success means any listener on mPort, not
        // necessarily the new process.
        var totolSleepTime = 0;
        do
        {
            if (WebSocketPort.isPortUsed(mPort))
            {
                return true;
            }

            var sleepTime = 10;
            System.Threading.Thread.Sleep(sleepTime);
            totolSleepTime += sleepTime;
        } while (totolSleepTime <= 20000);

        throw new Exception($"WebSocket server cannot be started");
    }

    /// <summary>
    /// Disposing the logger waits for its writer task, then closes the file.
    /// </summary>
    private void DasLocalProcess_Exited(object? sender, EventArgs e)
    {
        if (mLogger != null)
        {
            mLogger.Dispose();
            mLogger = null;
        }
    }

    /// <summary>
    /// Standard output and error both arrive here. The logger is made on the first line, writing to
    /// a file named after the process id, such as das.launcher-1234.log in the temp folder. Lines
    /// are kept only when DasLocalLogging is "1".
    /// </summary>
    private void DasLocalProcess_OutputDataReceived(object sender, DataReceivedEventArgs e)
    {
        if (mLogger == null)
        {
            var logfile = Path.Combine(Path.GetTempPath(), $"das.launcher-{mDasLocalProcess.Id}.log");
            mLogger = new Logger(logfile);
            mLogger.Verb = Environment.GetEnvironmentVariable("DasLocalLogging") == "1";
        }

        mLogger.Log(e.Data);
    }


    private List<DasLocalProcessInfo> getDasLocalInstances()
    {
        var dasLocalInfoList = new List<DasLocalProcessInfo>();
        // GetProcessesByName takes the name without the extension.
        var processName = "das.local";
        Process[] runningProcesses = Process.GetProcessesByName(processName);
        foreach (var process in runningProcesses)
        {
            // A failure for one process, such as it exiting or a non-numeric port, is printed and
            // skipped, so the rest are still read.
            try
            {
                // Get command line arguments for the process
                var args = getCommandLineArgs(process);
                var (engineFolder, apikey, port) = extractCommandParameters(args);
                // A process missing any of the three values is ignored and never reused.
                if (!String.IsNullOrEmpty(engineFolder) && !String.IsNullOrEmpty(apikey) &&
                    !String.IsNullOrEmpty(port))
                {
                    dasLocalInfoList.Add(new DasLocalProcessInfo
                        { EngineFolder = engineFolder, ApiKey = apikey, Port = int.Parse(port), DasLocalProcess =
                        process });
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"{ex.ToString()}");
            }
        }

        return dasLocalInfoList;
    }

    private (string?, string?, string?) extractCommandParameters(string arguments)
    {
        // Needs "Das.Local.exe" in the command line, or every value comes back null. An
        // EngineFolder in quotes may contain spaces; an unquoted one ends at whitespace. ApiKey
        // captures its quotes, which are trimmed below: --ApiKey="abc" captures "abc" with its
        // quotes. An absent option yields an empty string.
        var regexPattern =
            @$".*Das\.Local\.exe""*(?>\s+[\S ]*--ApiKey=(?<ApiKey>\S+)|\s+[\S ]*--EngineFolder=(?>""(?<EngineFolder>.+)""|(?<EngineFolder>\S+))|\s+[\S ]*--urls\s+http:\/\/localhost:(?<Port>\w+))*";
        var match = Regex.Match(arguments, regexPattern, RegexOptions.IgnoreCase);
        if (match.Success)
        {
            var apikey = match.Groups["ApiKey"].Value.Trim('\"');
            var engineFolder = match.Groups["EngineFolder"].Value.Trim('\"');
            var port = match.Groups["Port"].Value.Trim('\"');
            return (engineFolder, apikey, port);
        }

        return (null, null, null);
    }


    /// <summary>
    /// Reads the command line through a WMI Win32_Process query. Any failure gives an empty string,
    /// so the process is skipped.
    /// </summary>
    private string getCommandLineArgs(Process process)
    {
        if (process == null)
            throw new ArgumentNullException("process");
        try
        {
            using (var searcher =
                   new System.Management.ManagementObjectSearcher(
                       "SELECT CommandLine FROM Win32_Process WHERE ProcessId = " + process.Id))
            using (System.Management.ManagementObjectCollection objects = searcher.Get())
            {
                // No result, or a null CommandLine, gives an empty string.
                return objects.Cast<System.Management.ManagementBaseObject>().SingleOrDefault()?["CommandLine"]
                    ?.ToString() ?? "";
            }
        }
        catch
        {
            return string.Empty;
        }
    }
}
