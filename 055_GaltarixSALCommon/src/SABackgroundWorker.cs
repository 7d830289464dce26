using System;
using System.Threading;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Runs DoWork on its own background thread: once at OnStart, then again after each polling
    /// interval, until OnStop or Dispose. DoWork returning true asks for the next run at once.
    /// An exception from DoWork goes to HandleException and the worker keeps running.
    /// </summary>
    public abstract class SABackgroundWorker : IDisposable
    {
        protected TimeSpan m_oPollingInterval;

        private readonly ThreadPriority m_ePriority;
        private readonly ManualResetEvent m_oStopEvent = new ManualResetEvent(false);
        private Thread m_oThread;

        protected SABackgroundWorker(TimeSpan oPollingInterval, ThreadPriority ePriority)
        {
            m_oPollingInterval = oPollingInterval;
            m_ePriority = ePriority;
        }

        protected abstract void HandleException(Exception oException);

        protected abstract string GetBackgroundThreadName();

        protected abstract bool DoWork();

        public void OnStart()
        {
            m_oStopEvent.Reset();
            m_oThread = new Thread(Run) { IsBackground = true, Priority = m_ePriority, Name = GetBackgroundThreadName() };
            m_oThread.Start();
        }

        /// <summary>Signals the thread to stop and waits until the running DoWork has returned.</summary>
        public void OnStop()
        {
            m_oStopEvent.Set();
            Thread oThread = m_oThread;
            m_oThread = null;
            if (oThread != null && oThread != Thread.CurrentThread)
            {
                oThread.Join();
            }
        }

        public void Dispose()
        {
            OnStop();
        }

        private void Run()
        {
            while (true)
            {
                bool bMore = false;
                try
                {
                    bMore = DoWork();
                }
                catch (Exception oException)
                {
                    HandleException(oException);
                }
                if (m_oStopEvent.WaitOne(bMore ? TimeSpan.Zero : m_oPollingInterval))
                {
                    return;
                }
            }
        }
    }
}
