/*
 * Picks one command object for a parsed action, traces the choice, and returns the integer result
 * of that command's Invoke called with the option dictionary.
 */
using System.Collections.Generic;
using PerfMonAgent.Utility;

namespace PerfMonAgent.Command
{
  static class CommandDispatcher
  {
    /// <summary>
    /// Each call builds a new command instance; nothing is kept between calls.
    /// </summary>
    public static int DispatchCommand(CommandAction action, Dictionary<int, object> args)
    {
      ICommand command = null;

      switch(action)
      {
        case CommandAction.kUsage:
        {
          Logging.TraceMessage("Invoking action 'Usage'");
          command = new Usage();
          break;
        }

        case CommandAction.kStart:
        {
          Logging.TraceMessage("Invoking action 'Start'");
          command = new Start();
          break;
        }

        case CommandAction.kStop:
        {
          Logging.TraceMessage("Invoking action 'Stop'");
          command = new Stop();
          break;
        }

        case CommandAction.kMonitor:
        {
          Logging.TraceMessage("Invoking action 'Monitor'");
          command = new Monitor();
          break;
        }
        case CommandAction.kUpgrade:
        {
          Logging.TraceMessage("Invoking action 'Upgrade'");
          command = new Upgrade();
          break;
        }

        // Any action without its own case falls back to Usage, with no trace message, so command
        // is never null when Invoke runs.
        default:
        {
          command = new Usage();
          break;
        }
      }

      return command.Invoke(args);
    }
  }
}
