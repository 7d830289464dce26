using System.Globalization;
using System.Resources;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Message texts of the layer (ObroViaRes.resx), looked up by their numeric id.
	/// </summary>
	internal class ObroViaRes
	{
		private static readonly ResourceManager sm_oResources = new ResourceManager("Galtarix.ObroVia.ObroViaRes", typeof(ObroViaRes).Assembly);

		internal string GetString(int nResID)
		{
			return sm_oResources.GetString(nResID.ToString(CultureInfo.InvariantCulture));
		}
	}
}
