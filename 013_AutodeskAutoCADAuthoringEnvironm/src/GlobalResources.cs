/*
 * Creates a ResourceManager for GlobalResources on first use and fetches objects by name, always
 * with the invariant culture, not the current UI culture.
 */
using System.Resources;
using System.Globalization;
using System.Runtime.CompilerServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
	internal class GlobalResources
	{
		private static ResourceManager rm_;

		public static object GetObject(string name)
		{
			if (rm_ == null)
			{
				rm_ = new ResourceManager(typeof(GlobalResources));
			}
			return rm_.GetObject(name, CultureInfo.InvariantCulture);
		}
	}
}
