/*
 * Creates a ResourceManager for LocalResources on first use and returns named strings in the
 * current UI culture, unlike the invariant lookup in GlobalResources.
 */
using System.Resources;
using System.Runtime.CompilerServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
	internal class LocalResources
	{
		private static ResourceManager rm_;

		public static string GetString(string name)
		{
			if (rm_ == null)
			{
				rm_ = new ResourceManager(typeof(LocalResources));
			}
			return rm_.GetString(name);
		}
	}
}
