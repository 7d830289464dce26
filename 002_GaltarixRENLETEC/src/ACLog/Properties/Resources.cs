using System.Globalization;
using System.Resources;

namespace ACLog.Properties
{
	/// <summary>
	/// The strings of the log assembly's resources (Resources.resx beside this file).
	/// </summary>
	internal class Resources
	{
		private static ResourceManager sm_oResourceManager;

		internal static ResourceManager ResourceManager
		{
			get
			{
				if (sm_oResourceManager == null)
					sm_oResourceManager = new ResourceManager("ACLog.Properties.Resources", typeof(Resources).Assembly);
				return sm_oResourceManager;
			}
		}

		internal static CultureInfo Culture { get; set; }

		/// <summary>Label of the session suffix of a station ID.</summary>
		internal static string Session { get { return ResourceManager.GetString("Session", Culture); } }

		/// <summary>Label of the instance suffix of a station ID.</summary>
		internal static string InstanceId { get { return ResourceManager.GetString("InstanceId", Culture); } }

		/// <summary>The product name that replaces the "{ProductName}" token.</summary>
		internal static string ProductName { get { return ResourceManager.GetString("ProductName", Culture); } }
	}
}
