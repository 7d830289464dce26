using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Tests
{
	class TestRes : DorvolinResourceManager
	{
		public TestRes() : base("Galtarix.RENLETEC.Tests.TestRes")
		{
		}
	}
}
