/*
 * Starts licensing at process start and stops it at shutdown. Initialize drains pooled SQL
 * connections for this machine and schedules a check worker, but only when a connection string is
 * configured; it marks the license as checked in every case. WaitForWorkers stops every scheduled
 * worker through the shared static scheduler.
 */
using System;
using Galtarix.SAL.Common;

namespace Galtarix.Licensing
{
    internal class LicenseService
    {
        /// <summary>
        /// One scheduler for the whole process, shared by Initialize, ScheduleWorker and
        /// WaitForWorkers.
        /// </summary>
        private static readonly WorkerScheduler scheduler = new WorkerScheduler();

        private static bool isLicenseChecked;

        public static bool IsLicenseChecked
        {
            get
            {
                return isLicenseChecked;
            }
            private set
            {
                isLicenseChecked = value;
            }
        }

        public static void Initialize()
        {
            Logger.Log(Logger.LogType.Info, global::Galtarix.Licensing.SharedData.Properties.Resources.ᐂ());
            string connectionString = LicenseEnvironmentProvider.Environment.ConnectionString;
            if (!string.IsNullOrEmpty(connectionString))
            {
                int num = SqlConnectionPool.DrainPool(MachineId.MacAddress, connectionString);
                string message = string.Format(global::Galtarix.Licensing.SharedData.Properties.Resources.ᐈ(), num);
                Logger.Log(Logger.LogType.Info, message);
                ScheduleWorker();
            }
            // Set even when no connection string exists and nothing was scheduled.
            IsLicenseChecked = true;
        }

        internal static void ScheduleWorker()
        {
            scheduler.ScheduleDefault();
        }

        public static void WaitForWorkers()
        {
            scheduler.StopAndReport();
            Logger.Log(Logger.LogType.Info, global::Galtarix.Licensing.SharedData.Properties.Resources.ᐃ());
        }
    }
}
