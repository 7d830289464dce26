using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using Galtarix.Licensing.DataReport;
using Galtarix.SAL.SALicImpLib;
using Xunit;

namespace Galtarix.SAL.Tests
{
    public class VolumeReportTests
    {
        static void StartReport(string connectionString, TimeSpan interval)
        {
            // Started as Start does once it has read the connection string and the interval from its configuration.
            var ctor = typeof(SALicBackgroundDataReport).GetConstructor(BindingFlags.NonPublic | BindingFlags.Instance, null,
                new[] { typeof(ILicInterfaceImp), typeof(TimeSpan), typeof(string) }, null);
            var report = ctor.Invoke(new object[] { new CLicInterfaceImp(), interval, connectionString });
            typeof(SALicBackgroundDataReport).GetField("_instance", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, report);
        }

        /// <summary>
        /// Runs a test on a thread of its own: under Mono, a pool thread that served a WCF call keeps a completed
        /// ambient transaction, on which SqlConnection.Open then fails.
        /// </summary>
        static void OnOwnThread(Action test)
        {
            Exception failure = null;
            var thread = new Thread(() => { try { test(); } catch (Exception e) { failure = e; } });
            thread.Start();
            thread.Join();
            if (failure != null)
                ExceptionDispatchInfo.Capture(failure).Throw();
        }

        [Fact]
        public void ReportWritesNoRowsWithoutVolumeLicenceAndStops() => OnOwnThread(() =>
        {
            string data = Path.Combine(Path.GetTempPath(), "sal-report-" + Guid.NewGuid().ToString("N"));
            var sql = SqlServer.Program.Start(RunningServer.FreePort(), data);
            try
            {
                string cs = "Data Source=127.0.0.1," + sql.Port + ";Initial Catalog=master;User ID=sa;Password=StandIn#1";
                StartReport(cs, TimeSpan.FromMinutes(1));
                // Stop writes the final report itself, in one transaction, and fails if the database cannot be reached.
                SALicBackgroundDataReport.Stop();

                using (var connection = new SqlConnection(cs))
                {
                    connection.Open();
                    var tables = new List<string>();
                    using (var reader = new SqlCommand("SELECT name FROM sqlite_master WHERE type = 'table'", connection).ExecuteReader())
                        while (reader.Read())
                            tables.Add(reader.GetString(0));
                    foreach (string table in tables)
                        Assert.Equal(0, Convert.ToInt32(new SqlCommand("SELECT COUNT(*) FROM " + table, connection).ExecuteScalar()));
                }
            }
            finally
            {
                sql.Stop();
                Directory.Delete(data, true);
            }
        });

        [Fact]
        public void StopFailsWhenTheDatabaseCannotBeReached() => OnOwnThread(() =>
        {
            StartReport("Data Source=127.0.0.1," + RunningServer.FreePort() + ";Initial Catalog=master;User ID=sa;Password=x;Connect Timeout=1", TimeSpan.FromHours(1));
            Assert.Throws<SqlException>(() => SALicBackgroundDataReport.Stop());
            // The failed stop leaves the reporter in place; it is let go here so that later servers stop cleanly.
            var instance = typeof(SALicBackgroundDataReport).GetField("_instance", BindingFlags.NonPublic | BindingFlags.Static);
            ((IDisposable)instance.GetValue(null)).Dispose();
            instance.SetValue(null, null);
        });
    }
}
