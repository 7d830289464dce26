/*
 * Starts ETW tracing for a target process and launches a separate monitor process to watch it.
 * Invoke builds a Config from positional arguments and makes sure the event provider is
 * registered, running a script from the target's install folder if needed. It then starts each
 * xperf logger with a random temp output file, saves the config to a temp file, and starts
 * AcPerfMonAgent.exe with /monitor pointing at that file. If anything fails after the loggers
 * start, it stops them and deletes their output.
 */
using PerfMonAgent.DataContract;
using PerfMonAgent.Utility;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace PerfMonAgent.Command
{
  public class Start : ICommand
  {
    /// <summary>
    /// On success returns the negated monitor process id, for example -4321 for id 4321; on failure
    /// returns a ReturnCode value.
    /// </summary>
    public virtual int Invoke(Dictionary<int, object> args)
    {
      Config config = null;
      ReturnCode status = BuildConfigData(args, out config);
      if (status != ReturnCode.kOk)
      {
        return (int)status;
      }

      // Registration runs only if the provider check fails; if registering also fails, the start
      // aborts.
      if (!EtlEventsRegistered() && !RegisterETLEvents(config.ProcessId))
      {
        return (int)ReturnCode.kNoRegisteration;
      }

      IDictionary<string, string> symbolTable = new Dictionary<string, string>();
      // $(ThisPid) is fixed, and $(ThisLoggerName) changes per logger; for example "-start
      // $(ThisLoggerName) -on ..." for logger AcPerfMonAcad becomes "-start AcPerfMonAcad -on
      // ...".
      symbolTable.Add("$(ThisPid)", config.ProcessId.ToString());
      symbolTable.Add("$(ThisLoggerName)", "");
      int rcode = 0;
      foreach (XPerfSetting xPerfSetting in config.LoggerSettings.Settings)
      {
        // The output path is stored on the setting before the config is saved, so the saved file
        // records each logger's file.
        xPerfSetting.LogFileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        symbolTable["$(ThisLoggerName)"] = xPerfSetting.Name;
        StringBuilder sb = new StringBuilder(SubstituteXperfParams(xPerfSetting.Arg, symbolTable));
        sb.AppendFormat(" -f \"{0}\"", xPerfSetting.LogFileName);
        // The first logger that fails stops the loop; the loggers already started are stopped in
        // the abort block below.
        if (!XPerf.ExecuteXperfWithArgs(sb.ToString(), 30000))
        {
          rcode = (int)ReturnCode.kError;
          break;
        }
      }

      var uniqueFileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

      try
      {
        Logging.TraceMessage("Start is saving config file to " + uniqueFileName);
        // CreateNew fails rather than overwrite an existing file with the same random name.
        using (FileStream fs = new FileStream(uniqueFileName, System.IO.FileMode.CreateNew))
        {
          Config.WriteToStream(fs, config);
        }
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
        rcode = (int)ReturnCode.kSaveConfig;
      }

      // Abort path: stops every registered logger and deletes the merged output file, if one was
      // produced.
      if (rcode != 0)
      {
        Logging.TraceMessage("Start is aborting due to error code " + rcode.ToString());
        var fileName = XPerf.StopRegisteredLoggers(config, null, 60000);
        if (fileName != null)
        {
          File.Delete(fileName);
        }
        return rcode;
      }

      Process monitorProcess = null;
      try
      {
        // The monitor receives only the config path; /trace carries tracing over to it.
        string monitorArgs = string.Format("/monitor /config=\"{0}\"", uniqueFileName);
        if (Logging.TraceEnabled)
        {
          monitorArgs += " /trace";
        }
        Logging.TraceMessage("Start is invoking the monitor with args " + monitorArgs);
        monitorProcess = Process.Start(new ProcessStartInfo("AcPerfMonAgent.exe", monitorArgs) { UseShellExecute = false });
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
        rcode = (int)ReturnCode.kNoMonitor;
        var stoppedFileName = XPerf.StopRegisteredLoggers(config, null, 60000);
        if (stoppedFileName != null)
        {
          File.Delete(stoppedFileName);
        }
        File.Delete(uniqueFileName);
        return rcode;
      }

      // A monitor that has already exited counts as a failure.
      if (monitorProcess != null && !monitorProcess.HasExited)
      {
        Logging.TraceMessage("Start started monitor process id " + monitorProcess.Id.ToString());
        return -monitorProcess.Id;
      }

      Logging.TraceMessage("Start failed to start monitor process, monitor exited with " + monitorProcess.ExitCode.ToString());
      return (int)ReturnCode.kNoMonitor;
    }

    /// <summary>
    /// Reads arguments by index: 0 user id, 1 process id, 4 version number, 5 merged log name, 6
    /// do-not-send, 7 authentication, 8 analyze-only, 9 result file, 11 product data. A wrong type
    /// throws, is reported and yields kNoConfig. A user id is required unless analyze-only, and the
    /// process id must be non-zero.
    /// </summary>
    private ReturnCode BuildConfigData(Dictionary<int, object> args, out Config config)
    {
      config = new Config();
      try
      {
        if (args.ContainsKey(0))
        {
          config.UserId = (string)args[0];
        }
        if (args.ContainsKey(1))
        {
          config.ProcessId = (int)args[1];
        }
        if (args.ContainsKey(4))
        {
          config.Vernum = (string)args[4];
        }
        else
        {
          config.Vernum = null;
        }
        if (args.ContainsKey(5))
        {
          config.MergedLogFileName = (string)args[5];
        }
        else
        {
          config.MergedLogFileName = null;
        }
        if (args.ContainsKey(6))
        {
          config.DoNotSend = (bool)args[6];
        }
        else
        {
          config.DoNotSend = false;
        }
        if (args.ContainsKey(7))
        {
          config.Authentication = (string)args[7];
        }
        if (args.ContainsKey(8))
        {
          config.AnalyzeOnly = (bool)(args[8]);
        }
        if (args.ContainsKey(9))
        {
          config.ResultFile = (string)(args[9]);
        }
        if (args.ContainsKey(11))
        {
          config.UPIData = (string)(args[11]);
        }
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
        config = null;
      }

      bool userAuthenticated = false;
      if (config != null)
      {
        userAuthenticated =
          config.AnalyzeOnly ||
          (config.UserId != null && config.UserId.Length != 0);
      }
      if (config == null || !userAuthenticated || config.ProcessId == 0)
      {
        return ReturnCode.kNoConfig;
      }

      // Analyze-only uses two fixed loggers, one for the application provider and one for kernel
      // process, thread and file IO events; otherwise the settings come from the host, and an
      // empty list is rejected.
      if (config.AnalyzeOnly)
      {
        var xPerfSettings =
          new XPerfSettings();
        xPerfSettings.Settings = new XPerfSetting[2];
        xPerfSettings.Settings[0] = new XPerfSetting();
        xPerfSettings.Settings[0].Name = "AcPerfMonAcad";
        xPerfSettings.Settings[0].Arg = "-start $(ThisLoggerName) -on \"Autodesk-AutoCAD\" -Buffersize 1024";
        xPerfSettings.Settings[1] = new XPerfSetting();
        xPerfSettings.Settings[1].Name = "AcPerfMonKernel";
        xPerfSettings.Settings[1].Arg = "-on PROC_THREAD+FILE_IO+FILE_IO_INIT+FILENAME -Buffersize 1024";
        config.LoggerSettings = xPerfSettings;
      }
      else
      {
        XPerfSettings xPerfSettings = null;
        ReturnCode status = Config.GetXPerfSettingsFromHost(out xPerfSettings);
        if (status != ReturnCode.kOk)
        {
          config = null;
          return status;
        }
        if (xPerfSettings.Settings.Length == 0)
        {
          config = null;
          return ReturnCode.kNoConfig;
        }
        config.LoggerSettings = xPerfSettings;
      }
      return ReturnCode.kOk;
    }

    /// <summary>
    /// Replaces each key literally wherever it occurs, one key after another.
    /// </summary>
    private string SubstituteXperfParams(string args, IDictionary<string, string> parameters)
    {
      StringBuilder sb = new StringBuilder(args);
      foreach (string pKey in parameters.Keys)
      {
        sb.Replace(pKey, parameters[pKey]);
      }
      return sb.ToString();
    }

    /// <summary>
    /// Runs wevtutil to get the publisher and scans its output for the provider GUID. The provider
    /// counts as registered only if the GUID is found and the exit code is 0; the process is killed
    /// if it is still running after 10000 ms.
    /// </summary>
    private bool EtlEventsRegistered()
    {
      ProcessStartInfo p = new ProcessStartInfo("wevtutil.exe");
      p.Arguments = "gp Autodesk-AutoCAD";
      p.UseShellExecute = false;
      p.CreateNoWindow = true;
      p.RedirectStandardOutput = true;
      try
      {
        bool providerFound = false;
        Logging.TraceMessage("Start is checking if ETL events are registered");
        Process proc = Process.Start(p);
        // Reading stdout to the end before WaitForExit keeps a full pipe from blocking the child
        // process.
        while (!proc.StandardOutput.EndOfStream)
        {
          var line = proc.StandardOutput.ReadLine();
          if (line.Contains("7a787fa2-d448-4bd1-8958-4c5be9f8c6bb"))
          {
            providerFound = true;
          }
        }
        proc.WaitForExit(10000);
        if (!proc.HasExited)
        {
          proc.Kill();
          return false;
        }
        Logging.TraceMessage(string.Format("Start found ETL events are {0} registered", proc.ExitCode == 0 ? "" : "not"));
        return proc.ExitCode == 0 && providerFound;
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      return false;
    }

    /// <summary>
    /// Finds the target's install folder from its main module and runs acad-etw.bat /register
    /// there. Returns true once the script exits within 30000 ms; a timeout kills it and returns
    /// false.
    /// </summary>
    private bool RegisterETLEvents(int processId)
    {
      try
      {
        Logging.TraceMessage(string.Format("Start is registering ETL events for process {0}", processId));
        // GetProcessById throws ArgumentException for an id with no running process, and the catch
        // turns that into false.
        Process p = Process.GetProcessById(processId);
        if (p == null)
        {
          return false;
        }

        string autocadInstallPath = Path.GetDirectoryName(p.MainModule.FileName);

        string[] files = Directory.GetFiles(autocadInstallPath, "acad-etw.bat");
        string batFile = null;
        if (files.Length != 0)
        {
          batFile = files[0];
        }
        else
        {
          Logging.TraceMessage(string.Format("Start did not find acad.etw.bat"));
          return false;
        }
        ProcessStartInfo start = new ProcessStartInfo(batFile);
        start.WorkingDirectory = autocadInstallPath;
        start.Arguments = "/register";
        start.UseShellExecute = false;
        start.CreateNoWindow = true;

        Logging.TraceMessage(string.Format("Start is starting acad-etw.bat from {0}", start.WorkingDirectory));
        Process proc = Process.Start(start);
        proc.WaitForExit(30000);
        if (!proc.HasExited)
        {
          Logging.TraceMessage("Start failed to register ETL events, timeout");
          proc.Kill();
          return false;
        }
        return true;
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
        return false;
      }
    }
  }
}
