/*
 * Runs the licensing proxy against a separate licence service process and checks its WCF and
 * Remoting listeners, request relaying, dropping of idle clients and start-up failures from
 * toaconfig.xml. The nested usings dispose the proxy before the licence service, so the proxy
 * stops while its service still runs. Dispose deletes the shared toaconfig.xml after each test, so
 * every test starts without one.
 */
using System;
using System.IO;
using System.ServiceModel;
using System.Threading;
using ACLicInf;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Xunit;

namespace Galtarix.Licensing.Tests
{
    public class ProxyTests : IDisposable
    {
        public void Dispose()
        {
            // xUnit calls Dispose after each test, and this runs even when the test failed.
            File.Delete(Setup.ToaConfig);
        }

        [Fact]
        public void RunLocallyServesBothChannelsUntilTheStopEventThenClosesThem()
        {
            using (StandIn platform = new StandIn())
            using (RunningProxy proxy = new RunningProxy(platform))
            {
                // The Remoting channel listens alongside the WCF port that the proxy was started
                // on.
                Assert.True(Setup.Listens(Setup.RemotingPort));
                // The access key that is not marked default is written back, marked.
                Assert.Contains("<licServiceURI default=\"False\">" + platform.Address + "</licServiceURI>", File.ReadAllText(Setup.ToaConfig));

                // Stop returns the exit code of -runlocally. After it, neither port is listening.
                Assert.Equal(0, proxy.Stop());
                Assert.False(Setup.Listens(proxy.Port));
                Assert.False(Setup.Listens(Setup.RemotingPort));
            }
        }

        [Fact]
        public void LicenceClientIsRefusedThroughTheProxyAndDroppedAfterItsAliveTime()
        {
            using (StandIn platform = new StandIn())
            using (RunningProxy proxy = new RunningProxy(platform, aliveSec: 2))
            {
                // The client's configuration now names this proxy's port as the licence server.
                Setup.PointClientAt(proxy.Port);
                using (LicClientConnection client = new LicClientConnection())
                {
                    client.InitWithName("ACUI");
                    // The licence service refuses feature 15, so the call returns false.
                    Assert.False(client.HasLicense(15));
                    // The service logs the host name from toaconfig.xml and the locally built host
                    // key with the client name.
                    platform.AssertWrote("Ping proxy-one: " + SALicSession.BuildHostKey() + " ACUI key 0");
                    platform.AssertWrote("GetServerInfo proxy-one");

                    // Four seconds outlasts the two-second alive time, so the proxy has dropped
                    // the client. The next call throws 9004 with a Reconnect response.
                    Thread.Sleep(4000);
                    LicClientException dropped = Assert.Throws<LicClientException>(() => client.HasLicense(15));
                    Assert.Equal(9004, dropped.Error);
                    Assert.Equal(SALicClientErrResponseEnum.Reconnect, dropped.ClientResponse);
                }
            }
        }

        [Fact]
        public void RequestsAreRelayedAndRefusedByThePlatform()
        {
            using (StandIn platform = new StandIn())
            using (RunningProxy proxy = new RunningProxy(platform))
            using (ChannelFactory<ISALicInterface> factory = new ChannelFactory<ISALicInterface>(new BasicHttpBinding(),
                new EndpointAddress("http://localhost:" + proxy.Port + "/any")))
            {
                ISALicInterface server = factory.CreateChannel();
                // The server fills in the key and boot id. They start at -1 and empty.
                long key = -1;
                Guid boot = Guid.Empty;
                SALicSrvExceptionWcf ex = null;
                server.GetLicSrvKeyWithException("station1", "Scan", ref key, ref boot, ref ex);
                Assert.Null(ex);
                // Ping returns the same boot id that the key request gave.
                Assert.Equal(boot, server.Ping());

                object result = null;
                object[] refArgs = null;
                // Every call reuses the key and boot id from the first request. The exception also
                // stays in ex for the message check that follows.
                Func<LicOperationEnum, object[], SALicSrvExceptionWcf> execute = (op, args) =>
                {
                    server.ExecuteWithException(key, boot, (int)op, args, ref result, ref refArgs, ref ex);
                    return ex;
                };
                Assert.Equal(8010, execute(LicOperationEnum.UseLicense, new object[] { 15, 0 }).Error);
                Assert.Contains("No feature licence 15 for station1 (Scan).", ex.Message);
                Assert.Equal(8010, execute(LicOperationEnum.UseVolumeLicenseDetailed, new object[] { 15, 3, 0 }).Error);
                Assert.Equal(8010, execute(LicOperationEnum.GetLicenseEquivalencyID3, new object[] { 15, 3, 0, 0, 0, 0 }).Error);
                Assert.Equal(7002, execute(LicOperationEnum.Activate, new object[] { "code" }).Error);

                // Naming the licence and disposing both succeed. After the dispose, the key is no
                // longer accepted and HasLicense fails with 9004.
                Assert.Null(execute(LicOperationEnum.SetLicenseName, new object[] { 15, "Scan station" }));
                Assert.Null(execute(LicOperationEnum.loeDispose, new object[0]));
                platform.AssertWrote("ClientDispose proxy-one: station1 Scan key 0");
                Assert.Equal(9004, execute(LicOperationEnum.HasLicense, new object[] { 15 }).Error);
            }
        }

        [Fact]
        public void MissingOrBrokenToaConfigStopsTheStartWithItsReason()
        {
            string output;
            File.Delete(Setup.ToaConfig);
            // The proxy runs as a separate process here. With no toaconfig.xml it exits with 255
            // and prints the reason.
            Assert.Equal(255, Setup.Run("-runlocally", out output));
            Assert.Contains("Proxy config file doesn't exist.", output);

            // The file exists but has no hostname element, so the start fails with a different
            // message.
            Setup.WriteToaConfig("<licServiceURI>http://127.0.0.1:1/</licServiceURI>");
            Assert.Equal(255, Setup.Run("-runlocally", out output));
            Assert.Contains("Cannot find 'hostname' element in toaconfig.xml file on proxy server machine.", output);
        }
    }
}
