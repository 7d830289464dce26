/*
 * Turns an argument array into one CommandAction plus an option dictionary keyed by CommandOptions
 * values cast to int, for the dispatcher to pass to a command. Switch names match
 * case-insensitively, while values are cut from the original argument after its first '=' and keep
 * their case. Parse rebuilds both results on each call and returns false on a conflicting action,
 * an unparsable /pid or an unknown argument.
 */
using System;
using System.Collections.Generic;
using PerfMonAgent.Utility;

namespace PerfMonAgent.Command
{
  class CommandLineParser
  {
    public CommandLineParser()
    {
      /// Initialize object members
      this.Options = null;
      // Options is null until Parse runs; Action starts as kUsage.
      this.Action = CommandAction.kUsage;
    }

    public bool
    Parse(string[] args)
    {
      /// Initialize object members
      this.Action = CommandAction.kUsage;
      // A new dictionary per call; only kAnalyzeOnly and kCancel are always present, and every
      // other key exists only if its switch was given.
      this.Options = new Dictionary<int, object>();

      /// Add default values
      // Analyze flag
      this.Options[(int)CommandOptions.kAnalyzeOnly] = false;
      // Cancel
      this.Options[(int)CommandOptions.kCancel] = false;

      uint loopIndex = 0;
      foreach(string arg in args)
      {
        // The first element is never examined, whatever it holds; the counter advances on every
        // element.
        if(loopIndex++ == 0) continue;

        if(arg.ToLower() == "/start")
        {
          // Only one of /start, /stop and /monitor may appear: a second one returns false with
          // Action left at the first, e.g. '/start /stop' fails as kStart.
          if(Action == CommandAction.kUsage) Action = CommandAction.kStart;
          else
            return false;
        }

        else if(arg.ToLower() == "/stop")
        {
          if(Action == CommandAction.kUsage) Action = CommandAction.kStop;
          else
            return false;
        }

        else if(arg.ToLower() == "/monitor")
        {
          if(Action == CommandAction.kUsage) Action = CommandAction.kMonitor;
          else
            return false;
        }

        else if(arg.ToLower().StartsWith("/userid=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kUserID] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];

        else if(arg.ToLower().StartsWith("/pid=", StringComparison.Ordinal))
        {
          try
          {
            // '/pid=1234' yields 1234; an empty, non-numeric or out-of-range value throws and is
            // handled below.
            int intPid = Convert.ToInt32(arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..]);
            Options[(int)CommandOptions.kPid] = intPid;
          }
          catch(Exception e)
          {
            Logging.ReportException(e);
            // On this failure the action set by earlier arguments is discarded.
            Action = CommandAction.kUsage;
            return false;
          }
        }

        else if(arg.ToLower().StartsWith("/config=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kConfig] = (arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..]).TrimStart('"').TrimEnd('"');

        else if(arg.ToLower() == "/trace")
          Options[(int)CommandOptions.kTrace] = true;

        else if(arg.ToLower().StartsWith("/vernum=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kVerNum] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];

        else if(arg.ToLower().StartsWith("/file=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kFileName] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];

        else if(arg.ToLower().StartsWith("/donotsend", StringComparison.Ordinal))
          Options[(int)CommandOptions.kDoNotSendReport] = true;

        else if (arg.ToLower().StartsWith("/upgrade", StringComparison.Ordinal))
        {
          // Set without the conflict check used above, so '/start /upgrade' ends as kUpgrade; any
          // argument beginning with /upgrade matches.
          this.Action = CommandAction.kUpgrade;
        }

        else if(arg.ToLower().StartsWith("/authen=", StringComparison.Ordinal))
        {
          this.Options[(int)CommandOptions.kAuthen] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];
        }

        else if(arg.ToLower() == "/analyzeonly")
        {
          this.Options[(int)CommandOptions.kAnalyzeOnly] = true;
        }

        else if(arg.ToLower() == "/cancel")
        {
          this.Options[(int)CommandOptions.kCancel] = true;
        }

        else if(arg.ToLower().StartsWith("/result=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kResult] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];

        else if (arg.ToLower().StartsWith("/upi=", StringComparison.Ordinal))
          Options[(int)CommandOptions.kUpi] = arg[(arg.IndexOf("=", StringComparison.Ordinal) + 1)..];

        else
        {
          // An unknown argument stops parsing; later arguments are not read.
          this.Action = CommandAction.kUsage;
          return false;
        }
      }

      // True even when no action switch appeared, in which case Action is still kUsage.
      return true;
    }

    public Dictionary<int, object> Options { get; private set; }

    public CommandAction Action { get; private set; }
  }
}
