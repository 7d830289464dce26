/*
 * Agent run modes; kUsage is zero, so it is the enum's default value.
 */
namespace PerfMonAgent.Command
{
    enum CommandAction
    {
        kUsage = 0,
        kStart,
        kStop,
        kMonitor,
        kUpgrade

    }
}
