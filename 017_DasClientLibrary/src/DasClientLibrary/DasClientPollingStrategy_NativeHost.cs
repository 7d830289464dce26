/*
 * Polls on a repeating 200 ms timer: starting attaches a handler that calls Polling on the given
 * context at each tick and enables the timer, and stopping halts the timer.
 */
using System.Timers;

namespace DasClientLibrary
{
    internal class DasClientPollingStrategy_NativeHost : IPollingStrategy
    {
        readonly Timer mTimer;
        public DasClientPollingStrategy_NativeHost()
        {
            mTimer = new Timer(200);
            mTimer.AutoReset = true;
        }
        void IPollingStrategy.startPolling(IDasClientContext context)
        {
            mTimer.Elapsed += new ElapsedEventHandler((sender, e) => context.Polling(context));
            if (!mTimer.Enabled)
                mTimer.Enabled = true;
        }
        void IPollingStrategy.stopPolling(IDasClientContext context)
        {
            mTimer.Stop();
        }
    }
}
