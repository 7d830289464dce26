using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Threading;
using Galtarix.SAL.Server;
using Xunit;

namespace Galtarix.RENLETEC.ACLicSrv.Tests
{
    public class VolumeReportTests
    {
        [Fact]
        public void ServiceWithTheVolumeReportOnWritesTheLastReportAndStops()
        {
            SqlServer.Server oSql = SqlServer.Program.Start(0, Path.Combine(Install.Root, "ReportData"));
            // The report is on with a connection string in KSALConnection.config beside FenleZa.dll, under the
            // name that part 018 reads (taken through the part's own decoder).
            string strName = (string)typeof(SALicSvr).Assembly.GetType("Galtarix.Licensing.StringDecoder")
                .GetMethod("Decode", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { "ᒻᓎᓙᓘᓛᓝᒭᓊᓝᓊᓋᓊᓜᓎ" });
            string strConfig = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KSALConnection.config");
            File.WriteAllText(strConfig, "<configuration><connectionStrings><add name=\"" + strName + "\" connectionString=\"Data Source=127.0.0.1,"
                + oSql.Port + ";Initial Catalog=master;User ID=sa;Password=StandIn#1\" /></connectionStrings></configuration>");
            try
            {
                string strOutput;
                using (ServiceStart oService = new ServiceStart())
                {
                    // The report's first cycle logs on to the database server (its connection stays in the pool).
                    IList oSessions = (IList)typeof(SqlServer.Server).GetField("Sessions", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(oSql);
                    for (int i = 0; i < 100 && oSessions.Count == 0; i++)
                        Thread.Sleep(100);
                    Assert.NotEmpty(oSessions);

                    Assert.Equal(0, oService.Stop(out strOutput));
                }
                Assert.Contains("Licensing Service stopped", strOutput);
            }
            finally
            {
                File.Delete(strConfig);
                oSql.Stop();
            }
        }
    }
}
