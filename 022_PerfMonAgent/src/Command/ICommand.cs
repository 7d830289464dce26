/*
 * Contract for runnable commands: int-keyed arguments in, integer result code out.
 */
using System.Collections.Generic;

namespace PerfMonAgent.Command
{
    interface ICommand
    {
        int Invoke(Dictionary<int, object> args);
    }
}
