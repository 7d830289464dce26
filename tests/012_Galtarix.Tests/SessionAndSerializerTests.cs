/*
 * Round-trips a refusal, a general error and licence info through SALicObjectSerializer. It checks
 * that the SOAP text uses the legacy type names LicSrvException, DorvolinException and
 * LicenseInfoExt instead of the SA ones. It also checks that the error number, client response and
 * message come back intact.
 */
using System;
using System.Text;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Xunit;

namespace Galtarix.SAL.Tests
{
    public class SessionAndSerializerTests
    {
        [Fact]
        public void ExceptionAndLicenceInfoTravelInTheLegacySoapForm()
        {
            var refusal = new SALicSrvException(this, 9004, SALicClientErrResponseEnum.Reconnect);
            byte[] soap = SALicObjectSerializer.SerializeObject(refusal);
            string text = Encoding.UTF8.GetString(soap);
            Assert.Contains(":LicSrvException", text);
            Assert.DoesNotContain("SALicSrvException", text);
            var back = Assert.IsType<SALicSrvException>(SALicObjectSerializer.DeserializeObject(soap));
            Assert.Equal(9004, back.Error);
            Assert.Equal(SALicClientErrResponseEnum.Reconnect, back.ClientResponse);
            // The message must also survive the trip, not just the error number and client
            // response.
            Assert.Equal(refusal.Message, back.Message);

            var error = new SAException("SALicSrv", 5, "engine {0}", new object[] { "down" });
            soap = SALicObjectSerializer.SerializeObject(error);
            Assert.Contains(":DorvolinException", Encoding.UTF8.GetString(soap));
            var errorBack = Assert.IsType<SAException>(SALicObjectSerializer.DeserializeObject(soap));
            // The source and the formatted text with its argument combine into this message when
            // it is read back.
            Assert.Equal("SALicSrv: engine down", errorBack.Message);

            // Licence info is written in the legacy form too. (Mono's SOAP formatter cannot read a DateTime
            // back, so its reading is not checked here.)
            var info = new SALicenseInfoExt(15, "Enterprise", 2, 30, 100, 50, new DateTime(2030, 1, 2), 1, 30, new DateTime(2026, 1, 1), 20, true, 0, 0,
                new ACLicInf.IExpirableVolume[0]);
            text = Encoding.UTF8.GetString(SALicObjectSerializer.SerializeObject(info));
            Assert.Contains(":LicenseInfoExt", text);
            Assert.Contains(">Enterprise<", text);
            Assert.DoesNotContain(":SALicenseInfo", text);

            // An exception with no legacy name still comes back as its own type.
            Assert.IsType<InvalidOperationException>(SALicObjectSerializer.DeserializeObject(SALicObjectSerializer.SerializeObject(new InvalidOperationException("other"))));
        }
    }
}
