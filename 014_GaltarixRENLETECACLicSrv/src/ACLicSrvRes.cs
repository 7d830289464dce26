/*
 * Resource manager bound to the ACLicSrv resource set, supplying this service's localized strings.
 */
using System.Resources;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.ACLicSrv
{
	public class ACLicSrvRes : DorvolinResourceManager
	{
		public ACLicSrvRes()
			: base("Galtarix.RENLETEC.ACLicSrv.ACLicSrvRes")
		{
		}
	}
}
