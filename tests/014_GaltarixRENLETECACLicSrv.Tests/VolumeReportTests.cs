using System;
using System.IO;
using System.Reflection;
using Galtarix.SAL.Server;
using Xunit;

namespace Galtarix.RENLETEC.ACLicSrv.Tests
{
    public class VolumeReportTests
    {
        /// <summary>
        /// The licence engine's stand-in has no volume licence, so a report holds no rows: the last report (event
        /// "Stop") is seen by its write to the configured database, which has gone away here. It is tried four times
        /// and its failure ends the stop.
        /// </summary>
        [Fact]
        public void ServiceStopWritesTheLastVolumeReportToItsDatabase()
        {
            SqlServer.Server oSql = SqlServer.Program.Start(0, Path.Combine(Install.Root, "ReportData"));
            // The report is on with a connection string in KSALConnection.config beside FenleZa.dll, under the
            // name that part 018 reads (taken through the part's own decoder). A short connect timeout keeps the
            // four tries of the last report within the stop's wait.
            string strName = (string)typeof(SALicSvr).Assembly.GetType("Galtarix.Licensing.StringDecoder")
                .GetMethod("Decode", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { "ᒻᓎᓙᓘᓛᓝᒭᓊᓝᓊᓋᓊᓜᓎ" });
            string strConfig = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KSALConnection.config");
            File.WriteAllText(strConfig, "<configuration><connectionStrings><add name=\"" + strName + "\" connectionString=\"Data Source=127.0.0.1,"
                + oSql.Port + ";Initial Catalog=master;User ID=sa;Password=StandIn#1;Connect Timeout=1\" /></connectionStrings></configuration>");
            try
            {
                string strOutput;
                using (ServiceStart oService = new ServiceStart())
                {
                    oSql.Stop();
                    Assert.Equal(1, oService.Stop(out strOutput));
                    Assert.Contains("System.Data.SqlClient.SqlException", oService.Errors);
                }
                Assert.DoesNotContain("Licensing Service stopped", strOutput);
            }
            finally
            {
                File.Delete(strConfig);
                oSql.Stop();
            }
        }
    }
}
