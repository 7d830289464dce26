/*
 * Creates license check workers and stops them together at shutdown. Each Schedule call starts one
 * worker and adds it to a thread-safe bag, up to MaxRetryCount workers. StopAndReport stops every
 * worker in parallel, then logs a warning for each cached license item whose ᐁ() value is
 * non-zero.
 */
using System;
using System.Collections.Concurrent;
using System.Threading.Tasks;
using Galtarix.Licensing.SharedData.Properties;

namespace Galtarix.Licensing
{
    internal class WorkerScheduler
    {
        private readonly ConcurrentBag<LicenseCheckWorker> workers = new ConcurrentBag<LicenseCheckWorker>();

        /// <summary>
        /// Never reset, so the cap warning is logged at most once for each scheduler.
        /// </summary>
        private bool limitWarningLogged;

        public void ScheduleDefault()
        {
            Schedule(RetryConfiguration.RetryDelay);
        }

        private void Schedule(TimeSpan interval)
        {
            if (workers.Count >= RetryConfiguration.MaxRetryCount)
            {
                if (!limitWarningLogged)
                {
                    Logger.Log(Logger.LogType.Warning, string.Format(global::Galtarix.Licensing.SharedData.Properties.Resources.ᐏ(), workers.Count));
                    limitWarningLogged = true;
                }
                return;
            }
            // Workers are numbered from 1: with two already in the bag, the new one gets number 3.
            LicenseCheckWorker worker = new LicenseCheckWorker(interval, workers.Count + 1);
            worker.OnStart();
            workers.Add(worker);
            Logger.Log(Logger.LogType.Info, string.Format(global::Galtarix.Licensing.SharedData.Properties.Resources.ᐁ(), workers.Count));
        }

        public void StopAndReport()
        {
            // Parallel.ForEach returns only after every OnStop call has finished.
            Parallel.ForEach(workers, StopWorker);
            LicenseCacheItem.AnyInvalid();
            foreach (LicenseCacheItem current in LicenseCacheItem.GetAll())
            {
                string arg = string.Format(StringDecoder.Decode("ᓤᒙᓦᒉᓤᒚᓦ"), current.ᐂ(), current.ᐃ());
                if (current.ᐁ() != 0L)
                {
                    Logger.Log(Logger.LogType.Warning, string.Format(global::Galtarix.Licensing.SharedData.Properties.Resources.ᐎ(), arg, current.LicenseId, current.ᐁ()));
                }
            }
        }

        private static void StopWorker(LicenseCheckWorker worker)
        {
            worker.OnStop();
        }
    }
}
