/*
 * Starts the licence service, and a client named ACUI connects but is refused licence 15. The
 * service stops with exit code 0. A client made with no server running then throws at InitWithName
 * with error 7004. It is released with ClientDispose because it is not in a using block.
 */
using Galtarix.RENLETEC.ACLicClnt;
using Xunit;

namespace Galtarix.RENLETEC.ACLicSrv.Tests
{
    public class LicClientTests
    {
        [Fact]
        public void ClientGetsNoLicenceFromTheRunningServerAndFailsWithoutOne()
        {
            using (ServiceStart oService = new ServiceStart())
            {
                // The first ACConfig entry does not answer; the client goes on to this machine's.
                using (LicClientConnection oClient = new LicClientConnection())
                {
                    oClient.InitWithName("ACUI");
                    Assert.False(oClient.HasLicense(15));
                }
                string strOutput;
                Assert.Equal(0, oService.Stop(out strOutput));
            }

            LicClientConnection oNoServer = new LicClientConnection();
            LicClientException oException = Assert.Throws<LicClientException>(() => oNoServer.InitWithName("ACUI"));
            Assert.Equal(7004, oException.Error);
            oNoServer.ClientDispose();
        }
    }
}
