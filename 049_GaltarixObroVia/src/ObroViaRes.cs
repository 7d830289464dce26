namespace Galtarix.ObroVia
{
	/// <summary>
	/// Message texts of the layer (ObroViaRes.resx), looked up by their numeric id.
	/// </summary>
	internal class ObroViaRes : Galtarix.RENLETEC.Error.DorvolinResourceManager
	{
		public ObroViaRes() : base("Galtarix.ObroVia.ObroViaRes") {}
	}
}
