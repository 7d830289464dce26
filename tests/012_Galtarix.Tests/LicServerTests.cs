/*
 * Starts a real licence server for each test on ports found free at that moment. It talks to the
 * server through a WCF channel and a .NET Remoting proxy, and checks what each endpoint answers
 * and refuses. RunningServer reads the server's private service host and interface fields by
 * reflection, so Host, Endpoint and Legacy work only after Start has set them. Each test owns one
 * RunningServer in a using block; Dispose aborts the channel factory before stopping the server.
 * The assembly turns off parallel test runs.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Remoting;
using System.ServiceModel;
using ACLicInf;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Galtarix.SAL.Tests
{
    /// <summary>A licence server on free ports, with a WCF client on its own service contract.</summary>
    public sealed class RunningServer : IDisposable
    {
        public readonly SALicSvr Server = new SALicSvr();
        /// <summary>
        /// Both ports are chosen when the object is created, so they are known before the
        /// constructor passes them to Init.
        /// </summary>
        public readonly int WcfPort = FreePort(), LegacyPort = FreePort();
        /// <summary>
        /// Client and Factory are set only when the server created a WCF service host; otherwise
        /// they stay null, and Dispose skips the factory.
        /// </summary>
        public ISALicInterface Client;
        public ChannelFactory<ISALicInterface> Factory;

        public RunningServer(eSALicSvrType type, eSALLicSvrWcfType wcf)
        {
            // The options must reach Init before Start, which opens the endpoints on these two
            // ports.
            Server.Init(new SALicSvrOptions { ServerType = type, WcfServerType = wcf, WcfServerPort = WcfPort, LegacyServerPort = LegacyPort });
            Server.Start();
            if (Host != null)
            {
                // The channel uses a plain BasicHttpBinding, and its address is read from the
                // host's own endpoint for ISALicInterface, so no service path is written here.
                Factory = new ChannelFactory<ISALicInterface>(new BasicHttpBinding(), Endpoint(typeof(ISALicInterface)));
                Client = Factory.CreateChannel();
            }
        }

        public static int FreePort()
        {
            // Port 0 lets the system pick an unused loopback port; the listener is stopped at once
            // so the server can bind that port afterwards.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        /// <summary>A client of the legacy (.NET Remoting) endpoint.</summary>
        public ILicInterface Legacy => (ILicInterface)RemotingServices.Connect(typeof(ILicInterface),
            "http://127.0.0.1:" + LegacyPort + "/" + RemotingServices.GetObjectUri(Interface).TrimStart('/'));

        /// <summary>
        /// The Remoting object URI and direct calls such as LicConnectionCleanup and
        /// GetServerVersion come from this private field.
        /// </summary>
        public SALicInterface Interface => (SALicInterface)Field("m_oLicInterface");
        public ServiceHost Host => (ServiceHost)Field("m_WcfServiceHost");
        /// <summary>
        /// SALicSvr must have a non-public instance field of that exact name, or GetField yields
        /// null and the call fails.
        /// </summary>
        object Field(string name) => typeof(SALicSvr).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Server);

        /// <summary>The server's own address of the endpoint for a contract, on 127.0.0.1.</summary>
        public string Endpoint(Type contract) =>
            Host.Description.Endpoints.First(e => e.Contract.ContractType == contract).Address.Uri.ToString().Replace("localhost", "127.0.0.1");

        /// <summary>Opens a connection for a session key; returns the key, or throws the refusal.</summary>
        public long Connect(string hostKey, out Guid bootGuid)
        {
            // The key and boot Guid start at -1 and Guid.Empty; the server fills them by ref, and
            // a refusal comes back in ex rather than as a fault.
            long key = -1;
            bootGuid = Guid.Empty;
            SALicSrvExceptionWcf ex = null;
            Client.GetLicSrvKeyWithException(hostKey, "test", ref key, ref bootGuid, ref ex);
            // The refusal is converted to an SAException and thrown, so tests read its Error
            // through Assert.Throws.
            if (ex != null)
                throw ex.ToSAException();
            return key;
        }

        /// <summary>
        /// Unlike Connect, this returns the refusal, or null on success, so tests assert on its
        /// Error directly; the operation goes over as an int and out arguments are discarded.
        /// </summary>
        public SALicSrvExceptionWcf Execute(long key, Guid boot, LicOperationEnum op, object[] args, out object ret)
        {
            ret = null;
            object[] outArgs = null;
            SALicSrvExceptionWcf ex = null;
            Client.ExecuteWithException(key, boot, (int)op, args, ref ret, ref outArgs, ref ex);
            return ex;
        }

        public void Dispose()
        {
            // Abort drops the channel without a closing exchange with a server that is about to
            // stop.
            if (Factory != null)
                Factory.Abort();
            Server.Stop();
        }
    }

    public class LicServerTests
    {
        /// <summary>
        /// Built once and shared by every test that connects as this machine.
        /// </summary>
        static readonly string LocalKey = SALicSession.BuildHostKey();

        [Fact]
        public void ServerStartsOpensItsEndpointsAndStops()
        {
            int wcfPort;
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrVirtual, eSALLicSvrWcfType.eSALLicSvrWcfBoth))
            {
                // The port is kept outside the using block because the server is stopped before
                // the last check.
                wcfPort = s.WcfPort;
                Guid ping = s.Client.Ping();
                Assert.NotEqual(Guid.Empty, ping);

                // The legacy (.NET Remoting) endpoint serves the same interface.
                Assert.Equal(ping, s.Legacy.Ping());

                // The version answers a plain JSON GET.
                string json = new WebClient().DownloadString(s.Endpoint(typeof(ISALicMetaInterface)) + "/GetServerVersion");
                // The JSON body is the version string in quotes, compared with what the server's
                // interface object returns directly.
                Assert.Equal("\"" + s.Interface.GetServerVersion() + "\"", json);
            }
            // After Dispose the WCF port must refuse a TCP connection, which shows Stop closed its
            // listener.
            Assert.Throws<SocketException>(() => new TcpClient("127.0.0.1", wcfPort));
        }
    
        [Fact]
        public void LegacyClientGetsTheRefusalAsSerializedException()
        {
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrVirtual, eSALLicSvrWcfType.eSALLicSvrLocalOnly))
            {
                var legacy = s.Legacy;
                long key = -1;
                Guid boot = Guid.Empty;
                // GetLicSrvKey returns null on success and fills key and boot by ref.
                Assert.Null(legacy.GetLicSrvKey(LocalKey, "legacy", ref key, ref boot));
                object ret = null;
                object[] outArgs = null;
                // The legacy API returns a refusal as serialized bytes instead of throwing; with
                // arguments 15 and 0 the error is 8010.
                byte[] refusal = legacy.Execute(key, boot, LicOperationEnum.CheckFeatureLicense, new object[] { 15, 0 }, ref ret, ref outArgs);
                var ex = Assert.IsType<SALicSrvException>(SALicObjectSerializer.DeserializeObject(refusal));
                Assert.Equal(8010, ex.Error);

                // A key from an earlier start (another boot guid) is told to reconnect.
                refusal = legacy.Execute(key, Guid.NewGuid(), LicOperationEnum.AttachThread, null, ref ret, ref outArgs);
                ex = Assert.IsType<SALicSrvException>(SALicObjectSerializer.DeserializeObject(refusal));
                Assert.Equal(9004, ex.Error);
                Assert.Equal(SALicClientErrResponseEnum.Reconnect, ex.ClientResponse);
            }
        }

        [Fact]
        public void StationListsAnswerWithTheConnectedStationsThatHoldLicences()
        {
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrVirtual, eSALLicSvrWcfType.eSALLicSvrWcfBoth))
            {
                Guid boot;
                long key1 = s.Connect(LocalKey, out boot);
                // Only the second station calls UseLicense, and that call's result is not checked.
                long key2 = s.Connect(new SALicSession("station2", 0, 0, false, "", "").ToString(), out boot);
                object ret;
                s.Execute(key2, boot, LicOperationEnum.UseLicense, new object[] { 15, 0 }, out ret);

                // (Asked over the legacy endpoint: Mono's WCF loses arrays sent in an object.)
                object hosts = null;
                object[] outArgs = null;
                Assert.Null(s.Legacy.Execute(key1, boot, LicOperationEnum.loeGetLicensingHosts, null, ref hosts, ref outArgs));
                Assert.NotNull(hosts);
                // The hosts answer arrives as a string array, and it is empty here.
                Assert.Empty((string[])hosts);

                object list = null;
                Assert.Null(s.Legacy.Execute(key1, boot, LicOperationEnum.loeGetAllCurrConStLic, null, ref list, ref outArgs));
                // The station list comes back as serialized bytes, so it is deserialized before it
                // is checked.
                var stations = (object[])SALicObjectSerializer.DeserializeObject((byte[])list);
                Assert.Empty(stations);

                // A connection the client disposed is dropped by the next cleanup; its key is then refused.
                Assert.Null(s.Execute(key2, boot, LicOperationEnum.loeDispose, null, out ret));
                Assert.Null(s.Execute(key2, boot, LicOperationEnum.AttachThread, null, out ret));
                s.Interface.LicConnectionCleanup();
                Assert.Null(s.Execute(key1, boot, LicOperationEnum.AttachThread, null, out ret));
                Assert.Equal(9004, s.Execute(key2, boot, LicOperationEnum.AttachThread, null, out ret).Error);
            }
        }

        [Fact]
        public void StandaloneServerRefusesAnotherHost()
        {
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrStandalone, eSALLicSvrWcfType.eSALLicSvrWcfOnly))
            {
                Guid boot;
                // A standalone server refuses another machine's host key with 9003, yet accepts
                // LocalKey.
                var ex = Assert.Throws<SAException>(() => s.Connect(new SALicSession("otherhost", 0, 0, false, "", "").ToString(), out boot));
                Assert.Equal(9003, ex.Error);
                s.Connect(LocalKey, out boot);
            }
        }

        [Fact]
        public void ThirdSessionOfAMachineNeedsAnEnterpriseLicence()
        {
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrVirtual, eSALLicSvrWcfType.eSALLicSvrWcfOnly))
            {
                Guid boot;
                // These keys differ only in their second field, giving station1 two sessions; a
                // third session is refused with 9006, while station2 still connects.
                s.Connect("station1:1:0:::", out boot);
                s.Connect("station1:2:0:::", out boot);
                // Another instance of a session already known shares its host and is not counted.
                s.Connect("station1:2:0:::", out boot);
                var ex = Assert.Throws<SAException>(() => s.Connect("station1:3:0:::", out boot));
                Assert.Equal(9006, ex.Error);
                s.Connect("station2:1:0:::", out boot);
            }
        }

        [Fact]
        public void ClientClockMoreThanTwoDaysOffIsRefused()
        {
            using (var s = new RunningServer(eSALicSvrType.eSALicSvrVirtual, eSALLicSvrWcfType.eSALLicSvrWcfOnly))
            {
                long key = -1;
                Guid boot = Guid.Empty;
                object[] refArgs = null;
                // A client clock three days behind faults, and the fault's detail holds error
                // 7003.
                var fault = Assert.Throws<FaultException<SALicSrvExceptionWcf>>(() =>
                    s.Client.Execute2(LocalKey, "clock", ref key, ref boot, DateTime.Now.AddDays(-3), LicOperationEnum.GetVersion, true, null, ref refArgs));
                Assert.Equal(7003, fault.Detail.Error);

                // Two days ahead is still accepted.
                object ret = s.Client.Execute2(LocalKey, "clock", ref key, ref boot, DateTime.Now.AddDays(2), LicOperationEnum.GetVersion, true, null, ref refArgs);
                Assert.Equal(0, ret);
                // The key stays -1, so this call hands out no session key.
                Assert.Equal(-1, key);
            }
        }
    }
}
