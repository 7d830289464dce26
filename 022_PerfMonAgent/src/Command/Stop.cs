using PerfMonAgent.Utility;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace PerfMonAgent.Command
{
  /// <summary>
  /// Signals the running monitor for the given process id to stop and then report.
  /// </summary>
  class Stop : ICommand
  {
    public virtual int Invoke(Dictionary<int, object> args)
    {
      int processId = 0;
      try
      {
        processId = (int)args[1];
      }
      catch (Exception exp)
      {
        Logging.ReportException(exp);
      }
      if (processId == 0)
      {
        Logging.TraceMessage("Stop aborted, processId is 0");
        return (int)ReturnCode.kNoConfig;
      }
      Logging.TraceMessage("Stopping monitor process, processId is " + processId.ToString());
      // Must match the event name the monitor waits on. The event is manual-reset, so it stays set
      // after Set.
      var monitorEventName = string.Format("AcPerfMonAgent{0}", processId);
      var monitorSignaled = new EventWaitHandle(false, EventResetMode.ManualReset, monitorEventName);
      monitorSignaled.Set();
      // Mono sees a named event only inside its own process: a file of its name in the temp folder
      // reaches the monitor.
      File.WriteAllText(Path.Combine(Path.GetTempPath(), monitorEventName), "");
      return 0;
    }
  }
}
